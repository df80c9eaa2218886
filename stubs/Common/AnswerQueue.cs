// Part of the stand-ins: the shell's answer queue. The shell's command file ("answer ...") and tests put the
// answers for the next dialogs here, in order. The stand-in dialogs take theirs (a file name, a signature, ...)
// when they are called; a button's answer (OK, Cancel, Yes, No, Retry, Repeat, Abort, Continue, ...) is pressed
// in the modal dialog that shows, whichever part opened it: while answers wait, a timer on the thread that queued
// them (the window's thread) looks for the top modal dialog and presses its enabled button whose text (or else
// DialogResult) is the first answer; that answer is taken only then, so a run repeats without a click.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Stubs
{
    public static class AnswerQueue
    {
        private static readonly Queue<string> Answers = new Queue<string>();

        [ThreadStatic]
        private static Timer watcher_;

        public static void Enqueue(string answer)
        {
            lock (Answers) Answers.Enqueue(answer);
            if (watcher_ == null)
            {
                watcher_ = new Timer { Interval = 50 };
                watcher_.Tick += (s, e) => PressAnswer();
            }
            watcher_.Start();
        }

        public static bool TryDequeue(out string answer)
        {
            lock (Answers)
            {
                answer = Answers.Count > 0 ? Answers.Dequeue() : null;
                return answer != null;
            }
        }

        public static void Clear()
        {
            lock (Answers) Answers.Clear();
        }

        /// <summary>
        /// Takes the first answer when the top modal dialog has an enabled button of that text or DialogResult and
        /// clicks that button from the message loop (a dialog that the click opens is then answered too); stops when
        /// no answer waits.
        /// </summary>
        private static void PressAnswer()
        {
            Button button;
            lock (Answers)
            {
                if (Answers.Count == 0)
                {
                    watcher_.Stop();
                    return;
                }
                string answer = Answers.Peek().Trim();
                Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
                var buttons = dialog == null ? new List<Button>() : Buttons(dialog).Where(b => b.Enabled && b.Visible).ToList();
                // The text first: Mono's message box gives its No button the DialogResult Cancel.
                button = buttons.FirstOrDefault(b => string.Equals(b.Text.Replace("&", ""), answer, StringComparison.OrdinalIgnoreCase))
                    ?? buttons.FirstOrDefault(b => string.Equals(b.DialogResult.ToString(), answer, StringComparison.OrdinalIgnoreCase));
                if (button == null)
                    return;
                Answers.Dequeue();
            }
            button.BeginInvoke(new Action(button.PerformClick));
        }

        private static IEnumerable<Button> Buttons(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                if (control is Button)
                    yield return (Button)control;
                foreach (Button button in Buttons(control))
                    yield return button;
            }
        }
    }
}
