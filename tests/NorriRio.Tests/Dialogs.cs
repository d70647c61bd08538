using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace NorriRio.Tests
{
    /// <summary>
    /// Answers the modal dialogs that a call opens on the test thread: each one, in turn, goes to
    /// the next handler.
    /// </summary>
    public sealed class Dialogs : IDisposable
    {
        private readonly Timer _timer = new Timer { Interval = 50 };
        private readonly Queue<Action<Form>> _handlers;
        private readonly HashSet<Form> _seen = new HashSet<Form>();

        public Dialogs(params Action<Form>[] handlers)
        {
            _handlers = new Queue<Action<Form>>(handlers);
            foreach (Form form in Application.OpenForms)
                _seen.Add(form);
            _timer.Tick += delegate
            {
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && !_seen.Contains(f));
                if (dialog == null || _handlers.Count == 0)
                    return;
                _seen.Add(dialog);
                _handlers.Dequeue()(dialog);
            };
            _timer.Start();
        }

        public int Unanswered { get { return _handlers.Count; } }

        public void Dispose() { _timer.Dispose(); }

        public static Control Find(Control parent, Func<Control, bool> match)
        {
            foreach (Control child in parent.Controls)
            {
                if (match(child))
                    return child;
                Control found = Find(child, match);
                if (found != null)
                    return found;
            }
            return null;
        }

        /// <summary>
        /// Clicks the button with that name or text.
        /// </summary>
        public static void Click(Form form, string button)
        {
            // Raised as the button does, so that buttons of windows that are not shown work too.
            Button target = (Button)Find(form, c => c is Button && (c.Name == button || c.Text == button));
            typeof(Button).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(target, new object[] { EventArgs.Empty });
        }

        /// <summary>
        /// Sets the named boxes' texts, then clicks OK.
        /// </summary>
        public static Action<Form> Fill(params string[] nameValuePairs)
        {
            return form =>
            {
                for (int i = 0; i < nameValuePairs.Length; i += 2)
                    Find(form, c => c.Name == nameValuePairs[i]).Text = nameValuePairs[i + 1];
                Click(form, "ok");
            };
        }

        public static Action<Form> Press(string button)
        {
            return form => Click(form, button);
        }
    }
}
