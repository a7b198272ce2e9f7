using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace TestKit
{
    /// <summary>
    /// Answers the modal dialogs that a handler under test opens (message boxes, file dialogs,
    /// the programs' own dialogs) from a script that the test sets, in the order they open, and
    /// records the text each one showed. A dialog with no answer left is closed with OK.
    /// </summary>
    public static class Dialogs
    {
        static readonly Queue<Action<Form>> answers = new Queue<Action<Form>>();
        static readonly HashSet<Form> seen = new HashSet<Form>();
        static readonly Dictionary<Form, DateTime> opened = new Dictionary<Form, DateTime>();
        static Timer timer;
        static int timerThread;

        /// <summary>The message (or title) of each dialog answered since the last Expect.</summary>
        public static readonly List<string> Shown = new List<string>();

        public static void Expect(params Action<Form>[] script)
        {
            // Mono's timers belong to the thread that starts them: one per test thread.
            if (timer == null || timerThread != System.Threading.Thread.CurrentThread.ManagedThreadId)
            {
                if (timer != null) timer.Dispose();
                timerThread = System.Threading.Thread.CurrentThread.ManagedThreadId;
                timer = new Timer { Interval = 100 };
                timer.Tick += Tick;
                timer.Start();
            }
            // Mono's file dialogs open in the last folder used: make it the test's own.
            typeof(Form).Assembly.GetType("System.Windows.Forms.MWFConfig").GetMethod("SetValue")
                .Invoke(null, new object[] { "FileDialog", "LastFolder", AppDomain.CurrentDomain.BaseDirectory });
            Shown.Clear();
            answers.Clear();
            foreach (var a in script)
                answers.Enqueue(a);
        }

        /// <summary>Clicks the button whose text is caption ("Yes", "No", "OK", "Save", ...).</summary>
        public static Action<Form> Click(string caption)
        {
            return f =>
            {
                var b = All(f).OfType<Button>().FirstOrDefault(x => x.Text.Replace("&", "") == caption);
                if (b != null) b.PerformClick();
                else f.DialogResult = caption == "Cancel" ? DialogResult.Cancel : DialogResult.OK;
            };
        }

        /// <summary>Types path into a file dialog, picks the filter (1-based, 0 keeps it) and accepts.</summary>
        public static Action<Form> File(string path, int filterIndex = 0)
        {
            return f =>
            {
                var combos = All(f).OfType<ComboBox>().Where(c => c.GetType() == typeof(ComboBox)).OrderBy(c => c.Top).ToList();
                if (filterIndex > 0)
                    combos[1].SelectedIndex = filterIndex - 1;
                combos[0].Text = path;
                var ok = All(f).OfType<Button>().First(b => b.Text.Replace("&", "") == "Save" || b.Text.Replace("&", "") == "Open");
                ok.PerformClick();
            };
        }

        /// <summary>Lets the test fill the program's own dialog, then closes it with result.</summary>
        public static Action<Form> Fill<T>(Action<T> fill, DialogResult result = DialogResult.OK) where T : Form
        {
            return f =>
            {
                fill((T)f);
                f.DialogResult = result;
            };
        }

        static IEnumerable<Control> All(Control c)
        {
            foreach (Control x in c.Controls)
            {
                yield return x;
                foreach (var y in All(x))
                    yield return y;
            }
        }

        static string TextOf(Form f)
        {
            var field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
            return field != null ? (string)field.GetValue(f) : f.Text;
        }

        static void Tick(object sender, EventArgs e)
        {
            // Mono reuses a file dialog's form: once hidden it may come back as a new dialog.
            seen.RemoveWhere(x => x.IsDisposed || !x.Visible);
            foreach (var x in opened.Keys.Where(x => x.IsDisposed || !x.Visible).ToList())
                opened.Remove(x);
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (!f.Modal || !f.Visible || seen.Contains(f))
                    continue;
                // Mono's file dialog hangs when answered while it still draws the thumbnails of
                // the folder it opened in: give it time first.
                if (!opened.ContainsKey(f))
                    opened[f] = DateTime.Now;
                if (f.GetType().FullName.Contains("CommonDialog") && DateTime.Now - opened[f] < TimeSpan.FromSeconds(2))
                    continue;
                seen.Add(f);
                Shown.Add(TextOf(f));
                (answers.Count > 0 ? answers.Dequeue() : Click("OK"))(f);
            }
        }
    }
}
