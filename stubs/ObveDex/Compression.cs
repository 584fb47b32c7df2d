// Stand-in for the outside library ObveDex (ObveDex.Compression), which can't be had here:
// a working replacement with only the members EVTARO.Util calls. Compress deflates the
// string's UTF-8 bytes and returns them in Base64; DeCompress restores the string.
using System;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace ObveDex
{
    public static class Compression
    {
        public static string Compress(string text)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                using (DeflateStream zip = new DeflateStream(ms, CompressionMode.Compress))
                {
                    byte[] data = Encoding.UTF8.GetBytes(text);
                    zip.Write(data, 0, data.Length);
                }
                return Convert.ToBase64String(ms.ToArray());
            }
        }

        public static string DeCompress(string text)
        {
            using (DeflateStream zip = new DeflateStream(new MemoryStream(Convert.FromBase64String(text)), CompressionMode.Decompress))
            using (StreamReader reader = new StreamReader(zip, Encoding.UTF8))
            {
                return reader.ReadToEnd();
            }
        }
    }
}
