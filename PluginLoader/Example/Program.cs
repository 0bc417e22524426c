// Does the desktop-search host's part (the host can't be had here): creates Loader,
// calls Load on each folder given and prints the plug-ins it returned.
using System;

static class Program
{
    static void Main(string[] args)
    {
        var loader = new Loader();
        foreach (string dir in args)
        {
            var found = loader.Load(dir);
            Console.WriteLine("Load(" + dir + "): " + found.Length + " plug-in(s)");
            foreach (var search in found)
                Console.WriteLine("  " + search.GetType().FullName);
        }
    }
}
