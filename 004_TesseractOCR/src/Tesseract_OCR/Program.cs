using System;
using System.Windows.Forms;

namespace Tesseract_OCR
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            // Visual styles must be enabled before any form is created.
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new Form1());
            // Mono's System.Messaging keeps its RabbitMQ connection on foreground threads that
            // nothing closes, so the process would outlive its window without this.
            Environment.Exit(0);
        }
    }
}
