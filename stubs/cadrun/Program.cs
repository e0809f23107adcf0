// Console runner of the CAD host stand-in (not the real host).
// Usage: cadrun <plug-in>... [<drawing>|-] [<save path>] < script
//   plug-ins are assembly names from the runner's folder (psm_ac, milania, renrolia); the first argument with a
//   file extension other than .dll or .exe is the drawing to open ("-" for a new empty one), the next the save path.
//   Standard input: a line names a command, the lines after it answer its prompts (see CadHost.Host.RunScript).
using System;
using System.Collections.Generic;
using System.IO;

namespace CadRun
{
    static class Program
    {
        [STAThread]
        static int Main(string[] args)
        {
            var plugins = new List<string>();
            var files = new List<string>();
            foreach (var a in args)
                if (a == "-" || (Path.HasExtension(a) && !a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) && !a.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))) files.Add(a);
                else plugins.Add(a);
            var host = new CadHost.Host();
            host.Load(plugins.ToArray());
            if (files.Count > 0 && files[0] != "-") host.Open(files[0]);
            host.RunScript(Console.In);
            Console.Out.Write(host.List());
            if (files.Count > 1) host.Save(files[1]);
            return 0;
        }
    }
}
