/*
 * Lets xUnit tests run WinForms code and check the message boxes it shows. Display uses the
 * existing DISPLAY or starts Xvfb, and UiCollection shares one Display across the "ui" collection.
 * Ui.Run runs an action on an STA thread while a timer records and closes message boxes, so modal
 * calls return.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace CSharpParts.Tests
{
    /// <summary>A display for the WinForms code: the running one, or an Xvfb it starts.</summary>
    public sealed class Display : IDisposable
    {
        private readonly Process xvfb;

        public Display()
        {
            if (!string.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")))
                return;
            // Random.Next(400) yields 0 to 399, so the display number is 90 to 489.
            int n = 90 + new Random().Next(400);
            xvfb = Process.Start(new ProcessStartInfo("Xvfb", ":" + n + " -screen 0 1024x768x24 -nolisten tcp")
            { UseShellExecute = false, RedirectStandardError = true });
            // Waits up to about ten seconds, 100 polls of 100 ms, for the server socket, then
            // continues regardless.
            for (int i = 0; i < 100 && !File.Exists("/tmp/.X11-unix/X" + n); i++)
                Thread.Sleep(100);
            Environment.SetEnvironmentVariable("DISPLAY", ":" + n);
        }

        public void Dispose()
        {
            if (xvfb != null && !xvfb.HasExited)
                xvfb.Kill();
        }
    }

    [CollectionDefinition("ui")]
    public class UiCollection : ICollectionFixture<Display> { }

    /// <summary>Runs UI code and collects the message boxes it shows, closing each one.</summary>
    public static class Ui
    {
        public static List<string> Run(Action act)
        {
            var shown = new List<string>();
            Exception error = null;
            var t = new Thread(() =>
            {
                var timer = new System.Windows.Forms.Timer { Interval = 100 };
                // Ticks fire while a modal box pumps messages; the break closes at most one box
                // per tick.
                timer.Tick += (s, e) =>
                {
                    foreach (Form f in Application.OpenForms)
                    {
                        if (f.GetType().Name != "MessageBoxForm") continue;
                        var text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                        shown.Add(f.Text + ": " + text.GetValue(f));
                        f.Close();
                        break;
                    }
                };
                timer.Start();
                // Captured here so it can be rethrown on the caller after Join.
                try { act(); }
                catch (Exception ex) { error = ex; }
                timer.Stop();
            });
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
            t.Join();
            if (error != null) throw error;
            return shown;
        }

        public static T Find<T>(Control form, string name) where T : Control
        {
            // Searches nested controls; no match throws IndexOutOfRangeException.
            return (T)form.Controls.Find(name, true)[0];
        }
    }
}
