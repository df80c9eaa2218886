// Part of the stand-ins: the shell's answer queue. The shell's command file ("answer ...") and tests put the
// answers for the next dialogs here; the stand-in dialogs and the shell's message box take them in order, so
// that a run repeats without a click.
using System.Collections.Generic;

namespace Stubs
{
    public static class AnswerQueue
    {
        private static readonly Queue<string> Answers = new Queue<string>();

        public static void Enqueue(string answer)
        {
            lock (Answers) Answers.Enqueue(answer);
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
    }
}
