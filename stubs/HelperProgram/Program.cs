// Plain stand-in for the outside programs that the update dialogs download and start
// (ECUSTOOLUpdate.exe, TeamViewerQS.exe): it notes that it ran, under which name and with which
// arguments, as a line in ran.log beside itself, and prints the same line.
using System;
using System.IO;
using System.Reflection;

class Program
{
    static void Main(string[] args)
    {
        string self = Assembly.GetEntryAssembly().Location;
        string line = Path.GetFileName(self) + " " + string.Join(" ", args);
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(self), "ran.log"), line + Environment.NewLine);
        Console.WriteLine(line);
    }
}
