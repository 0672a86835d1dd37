using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace TestSupport
{
    /// <summary>
    /// Answers the modal windows (message boxes, file dialogs) that the code under test opens, one
    /// answer per window in the order they appear, from a WinForms timer on the test's thread (Mono's
    /// message boxes and file dialogs are managed forms). Seen holds each window's message text
    /// (a message box) or title (any other window).
    /// </summary>
    public sealed class ModalAnswers : IDisposable
    {
        public readonly List<string> Seen = new List<string>();
        private readonly Queue<Action<Form>> answers;
        private readonly HashSet<Form> answered = new HashSet<Form>();
        private readonly Timer timer = new Timer { Interval = 100 };

        public ModalAnswers(params Action<Form>[] answers)
        {
            this.answers = new Queue<Action<Form>>(answers);
            timer.Tick += (s, e) =>
            {
                foreach (Form f in new ArrayList(Application.OpenForms))
                {
                    if (!f.Modal || answered.Contains(f) || this.answers.Count == 0) continue;
                    answered.Add(f);
                    // A file dialog shown again reuses its window: once hidden it is answered anew.
                    f.VisibleChanged += (o, a) => { if (!f.Visible) answered.Remove(f); };
                    FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    Seen.Add(text != null ? (string)text.GetValue(f) : f.Text);
                    this.answers.Dequeue()(f);
                }
            };
            timer.Start();
        }

        /// <summary>Presses the button of a message box that gives this result.</summary>
        public static Action<Form> Press(DialogResult result)
        {
            return f => f.DialogResult = result;
        }

        /// <summary>Types the files into a file dialog's name box and presses Open (or Save).</summary>
        public static Action<Form> ChooseFiles(params string[] paths)
        {
            // Mono's file dialog opens in its remembered last folder or, that one gone, in the
            // Desktop folder, and with that missing it refuses every name with a message box.
            System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop, Environment.SpecialFolderOption.DoNotVerify));
            return f =>
            {
                List<Control> controls = f.Controls.Cast<Control>().ToList();
                Label name = controls.OfType<Label>().First(l => l.Text == "File name:");
                controls.OfType<ComboBox>().First(c => c.Top == name.Top).Text = paths.Length == 1 ? paths[0] : string.Join(" ", paths.Select(p => "\"" + p + "\""));
                controls.OfType<Button>().First(b => b.Text == "Open" || b.Text == "Save").PerformClick();
            };
        }

        public void Dispose()
        {
            timer.Dispose();
        }
    }
}
