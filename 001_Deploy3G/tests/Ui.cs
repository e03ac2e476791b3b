using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace Deploy3G.Tests
{
    static class Ui
    {
        /// <summary>
        /// Runs action while a timer hands each modal window that opens to handle, once, when it is
        /// on top. The
        /// handler runs after the tick, so that the timer still fires for the windows it opens. An
        /// exception in the handler closes its window and is thrown again once action returns.
        /// </summary>
        public static void WithDialogs(Action action, Action<Form> handle)
        {
            Exception error = null;
            HashSet<Form> seen = new HashSet<Form>();
            Timer timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                // Only the window on top: one below it waits until it is back on top.
                Form form = Application.OpenForms.Cast<Form>().LastOrDefault();
                if (form != null && form.Modal && seen.Add(form))
                    form.BeginInvoke((Action)(() =>
                    {
                        try { handle(form); }
                        catch (Exception failure) { error = failure; form.Close(); }
                    }));
            };
            timer.Start();
            try { action(); }
            finally { timer.Dispose(); }
            if (error != null)
                throw error;
        }

        public static Control Find(Form form, string name)
        {
            return form.Controls.Find(name, true)[0];
        }

        public static void Click(Form form, string name)
        {
            ((Button)Find(form, name)).PerformClick();
        }

        /// <summary>
        /// Answers a message box with the button of the given text, or closes any other window.
        /// </summary>
        public static void Answer(Form form, string button)
        {
            Button match = form.Controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == button);
            if (match != null)
                match.PerformClick();
            else
                form.Close();
        }

        public static void Pump(int milliseconds)
        {
            DateTime until = DateTime.Now.AddMilliseconds(milliseconds);
            while (DateTime.Now < until)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(10);
            }
        }
    }
}
