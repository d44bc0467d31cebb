using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace LorriNo.Tests
{
    /// <summary>
    /// Closes each message box the code under test shows (under Xvfb) and keeps its caption and
    /// text, so that a job that ends in a message can be run and its message read.
    /// </summary>
    public sealed class MessageBoxCloser : IDisposable
    {
        public readonly List<string> Captions = new List<string>();
        public readonly List<string> Texts = new List<string>();
        private readonly Thread watcher;
        private volatile bool stop;

        public MessageBoxCloser()
        {
            watcher = new Thread(Watch) { IsBackground = true };
            watcher.Start();
        }

        private void Watch()
        {
            while (!stop)
            {
                Form box = null;
                try
                {
                    box = System.Windows.Forms.Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm" && f.Visible);
                }
                catch (InvalidOperationException)
                {
                }
                if (box != null)
                {
                    box.Invoke((Action)(() =>
                    {
                        Captions.Add(box.Text);
                        Texts.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box));
                        box.Close();
                    }));
                }
                Thread.Sleep(50);
            }
        }

        public void Dispose()
        {
            stop = true;
            watcher.Join();
        }
    }
}
