// Placeholder for the maker's installer (ITASetup.exe), which cannot be had. The updater downloads
// and runs it; it installs nothing and only records that it ran, and from where, in ITASetup.log
// beside itself.
using System;
using System.IO;
using System.Reflection;

public static class Setup
{
    public static void Main()
    {
        string self = Assembly.GetExecutingAssembly().Location;
        string line = DateTime.Now.ToString("s") + " ITASetup ran from " + self;
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(self), "ITASetup.log"), line + Environment.NewLine);
        Console.WriteLine(line);
    }
}
