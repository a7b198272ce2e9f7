using System;
using System.Windows.Forms;

namespace CyvaRex
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new ViewImageForm());
            // Mono's System.Messaging keeps its RabbitMQ connection on foreground threads that
            // nothing closes, so the process would outlive its window without this.
            Environment.Exit(0);
        }
    }
}
