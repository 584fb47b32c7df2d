// Stand-in for the COM class Msxml2.XMLHTTP (MSXML), which mdUpdateOnline.SendRequest makes with
// CreateObject("Msxml2.XMLHTTP"); there is no COM here. Only the members that caller uses; the
// request goes out through HttpWebRequest, so it follows the proxy setting (http_proxy).
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;

namespace Msxml2
{
    [ProgId("Msxml2.XMLHTTP")]
    public class XMLHTTP
    {
        private HttpWebRequest request;

        public string responseText { get; private set; }

        public void Open(string method, string url, bool async)
        {
            request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = method;
        }

        public void setRequestHeader(string name, string value)
        {
            if (name == "Content-Type")
                request.ContentType = value;
            else
                request.Headers[name] = value;
        }

        public void Send(string body)
        {
            byte[] data = Encoding.UTF8.GetBytes(body);
            request.ContentLength = data.Length;
            using (Stream s = request.GetRequestStream())
                s.Write(data, 0, data.Length);
            using (WebResponse response = request.GetResponse())
            using (StreamReader reader = new StreamReader(response.GetResponseStream()))
                responseText = reader.ReadToEnd();
        }
    }
}
