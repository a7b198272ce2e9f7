using System;
using System.Diagnostics;
using System.Windows.Forms;

namespace TestKit
{
    /// <summary>Runs the UI message loop of the test thread until a condition holds or time runs out.</summary>
    public static class Pump
    {
        public static bool Until(Func<bool> done, int milliseconds = 10000)
        {
            var sw = Stopwatch.StartNew();
            while (!done())
            {
                if (sw.ElapsedMilliseconds > milliseconds)
                    return false;
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
            return true;
        }
    }
}
