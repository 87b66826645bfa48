/*
 * Answer runs an action while a 50 ms WinForms timer finds every open MessageBoxForm. It records
 * each box's text from the private msgbox_text field and closes the box by setting DialogResult.
 * The timer only ticks while the action pumps messages, as a modal box does. TempFile returns a
 * path inside a new, unique temp folder; the file itself is not created.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

/// <summary>Answers every message box that an action opens, and keeps their texts.</summary>
static class Boxes
{
    public static List<string> Answer(Action action, DialogResult answer = DialogResult.OK)
    {
        var texts = new List<string>();
        var timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            // ToList takes a snapshot, because closing forms changes OpenForms during the loop.
            foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
            {
                texts.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                f.DialogResult = answer;
            }
        };
        timer.Start();
        try { action(); }
        finally { timer.Dispose(); }
        return texts;
    }

    public static string TempFile(string name)
    {
        string dir = Path.Combine(Path.GetTempPath(), "alt-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        return Path.Combine(dir, name);
    }
}
