namespace KhmerOCR.Tests
{
    using System;
    using System.IO;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;
    using System.Threading;

    /// <summary>
    /// For tests that drive Windows Forms under Mono: a thread of their own, and the program's
    /// folder moved to the test folder.
    /// </summary>
    internal static class FormsTestThread
    {
        /// <summary>
        /// The test folder, where the build copies what the program reads beside it (the
        /// Recognizers tables, the panel's Hand1.cur and Hand2.cur).
        /// </summary>
        public static readonly string Folder = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\');

        // Runs the body on its own STA thread and rethrows whatever it throws on the caller's
        // thread.
        public static void Run(Action body)
        {
            Exception error = null;
            Thread thread = new Thread(() =>
            {
                try
                {
                    body();
                }
                catch (Exception e)
                {
                    error = e;
                }
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            thread.Join();
            if (error != null)
            {
                ExceptionDispatchInfo.Capture(error).Throw();
            }
        }

        // Mono's own export: replaces the command line that Environment.GetCommandLineArgs, and
        // so Application.StartupPath, reads.
        [DllImport("__Internal")]
        private static extern int mono_runtime_set_main_args(int argc, string[] argv);

        /// <summary>
        /// Under dotnet test Application.StartupPath is the SDK's test host folder; until the
        /// result is disposed, the program runs as if started from the test folder.
        /// </summary>
        public static IDisposable FromTestFolder()
        {
            string[] args = Environment.GetCommandLineArgs();
            string[] moved = (string[]) args.Clone();
            moved[0] = Path.Combine(Folder, Path.GetFileName(args[0]));
            mono_runtime_set_main_args(moved.Length, moved);
            return new CommandLine(args);
        }

        private sealed class CommandLine : IDisposable
        {
            private readonly string[] args;

            public CommandLine(string[] args)
            {
                this.args = args;
            }

            public void Dispose()
            {
                mono_runtime_set_main_args(this.args.Length, this.args);
            }
        }
    }
}
