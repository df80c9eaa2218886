// Stand-in for the host program: starts the shell window, optionally running a command file (--commands FILE).
using System;
using System.Windows.Forms;

namespace Host
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            string commands = null;
            for (int i = 0; i < args.Length; i++)
                if (args[i] == "--commands" && i + 1 < args.Length)
                    commands = args[++i];

            Application.EnableVisualStyles();
            var shell = new Shell();
            shell.LoadContexts();
            if (commands != null)
                shell.Form.Shown += delegate { shell.RunCommandFile(commands); };
            Application.Run(shell.Form);
            return shell.ExitCode;
        }
    }
}
