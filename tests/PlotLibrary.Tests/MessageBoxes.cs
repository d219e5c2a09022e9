/*
 * Test helper that polls open forms every 50 ms on a WinForms timer, whose ticks run on the UI
 * thread while a modal loop pumps messages. A form carrying a private msgbox_text field counts as
 * a message box: its text is recorded once and its first button is clicked. A job blocked on the
 * box can then go on.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace PlotLibrary.Tests
{
    /// <summary>Records the message boxes a job shows and closes each with its first button.</summary>
    sealed class MessageBoxes : IDisposable
    {
        readonly Timer clock = new Timer { Interval = 50 };
        readonly HashSet<Form> seen = new HashSet<Form>();
        public readonly List<string> Messages = new List<string>();

        public MessageBoxes()
        {
            clock.Tick += (sender, e) =>
            {
                // Takes a snapshot, since closing forms changes Application.OpenForms.
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                {
                    FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    // seen.Add returns false for a form already handled, so a box still open on a
                    // later tick is neither recorded nor clicked twice.
                    if (text == null || !f.Visible || !seen.Add(f))
                        continue;
                    Messages.Add((string)text.GetValue(f));
                    // BeginInvoke defers the click until this tick handler has returned.
                    f.BeginInvoke(new Action(() => f.Controls.OfType<Button>().First().PerformClick()));
                }
            };
            clock.Start();
        }

        public void Dispose()
        {
            clock.Dispose();
        }
    }
}
