using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using paintWindow;
using Xunit;

// The editor's windows share one UI thread, so its tests run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Opens Form1 as Program does and drives it as a user would: controls by name, clicks, values.
/// Modal dialogs are answered from a timer: message boxes are recorded and confirmed, file
/// dialogs get FileToOpen or FileToSave. HOME and the Mono registry point at a throwaway folder, and the run starts with no database.
/// </summary>
public sealed class Editor : IDisposable
{
    public static readonly string Temp = Path.Combine(Path.GetTempPath(), "paintWindow-tests-" + Guid.NewGuid().ToString("N"));
    private static readonly string NoPictures = Directory.CreateDirectory(Path.Combine(Temp, "dialogs")).FullName;

    static Editor()
    {
        Directory.CreateDirectory(Temp);
        Environment.SetEnvironmentVariable("HOME", Temp);
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Temp, "data"));
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Temp, "registry"));
        // The program keeps its database beside itself; each run starts without one.
        File.Delete(AppDomain.CurrentDomain.BaseDirectory + "ixlania.sqlite");
    }

    public readonly Form1 Form;
    public readonly List<string> Messages = new List<string>();
    public string FileToOpen, FileToSave, Printer;
    public DialogResult Answer = DialogResult.Yes;
    private readonly Timer answerer = new Timer { Interval = 100 };
    private readonly HashSet<Form> answered = new HashSet<Form>();

    public Editor()
    {
        answerer.Tick += (s, e) => AnswerDialogs();
        answerer.Start();
        Form = new Form1();
        Form.Show();
        Application.DoEvents();
    }

    public T Get<T>(string name) where T : class
    {
        var field = typeof(Form1).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
        return (T)field.GetValue(Form);
    }

    public void Set(string name, object value)
    {
        typeof(Form1).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).SetValue(Form, value);
    }

    public void Click(string name)
    {
        // Mono's file dialogs make thumbnails of the pictures in the folder of their file name, on a
        // thread that deadlocks with an early answer; they start in a folder without pictures.
        Get<FileDialog>("openDialog").FileName = Get<FileDialog>("sDlg").FileName = Path.Combine(NoPictures, "picture");
        object control = Get<object>(name);
        if (control is ToolStripItem) ((ToolStripItem)control).PerformClick();
        else ((Button)control).PerformClick();
        Application.DoEvents();
    }

    /// <summary>Presses the left button on a control at one point, moves to another and releases it there; from == to is a click.</summary>
    public void Drag(string name, Point from, Point to)
    {
        Control control = Get<Control>(name);
        foreach (var step in new[] { Tuple.Create("OnMouseDown", from), Tuple.Create("OnMouseMove", to), Tuple.Create("OnMouseUp", to) })
            typeof(Control).GetMethod(step.Item1, BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(control, new object[] { new MouseEventArgs(MouseButtons.Left, 1, step.Item2.X, step.Item2.Y, 0) });
        Application.DoEvents();
    }

    /// <summary>Presses Ctrl+Z on the window, or on the control given.</summary>
    public void Undo(Control control = null)
    {
        typeof(Control).GetMethod("OnKeyDown", BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(control ?? Form, new object[] { new KeyEventArgs(Keys.Control | Keys.Z) });
    }

    public Bitmap Picture { get { return (Bitmap)Get<PictureBox>("pictureBox1").Image; } }

    /// <summary>Writes a picture of the given size, with a red left half and a blue right half, and opens it.</summary>
    public Bitmap Open(int width = 40, int height = 20)
    {
        var bitmap = new Bitmap(width, height);
        using (var g = Graphics.FromImage(bitmap))
        {
            g.FillRectangle(Brushes.Red, 0, 0, width / 2, height);
            g.FillRectangle(Brushes.Blue, width / 2, 0, width - width / 2, height);
        }
        FileToOpen = Path.Combine(Temp, "open.png");
        bitmap.Save(FileToOpen);
        Click("toolStripButton3");
        return bitmap;
    }

    private static IEnumerable<Control> All(Control parent)
    {
        foreach (Control child in parent.Controls)
        {
            yield return child;
            foreach (Control grandchild in All(child)) yield return grandchild;
        }
    }

    private void AnswerDialogs()
    {
        foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
        {
            var controls = All(dialog).ToList();
            var fileName = controls.OfType<ComboBox>().FirstOrDefault(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown);
            var buttons = controls.OfType<Button>().ToList();
            if (dialog.GetType().FullName == "System.Windows.Forms.MessageBox+MessageBoxForm")
            {
                if (!answered.Add(dialog)) continue;
                Messages.Add(dialog.Controls.Count > 0 ? string.Join(" ", typeof(Form).Assembly.GetType("System.Windows.Forms.MessageBox+MessageBoxForm")
                    .GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(dialog)) : dialog.Text);
                // Mono's message box buttons carry their answer in their text, not in DialogResult.
                var answer = buttons.FirstOrDefault(b => b.Text == Answer.ToString()) ?? buttons.FirstOrDefault(b => b.Text == "OK");
                // Answered on the box's own thread: the update check shows its boxes from a worker thread.
                dialog.BeginInvoke((Action)(() => { if (answer != null) answer.PerformClick(); else dialog.DialogResult = DialogResult.OK; }));
                continue;
            }
            if (fileName != null)
            {
                var open = buttons.FirstOrDefault(b => b.Text == "Open");
                fileName.Text = open != null ? FileToOpen : FileToSave;
                (open ?? buttons.First(b => b.Text == "Save")).PerformClick();
                continue;
            }
            // Other dialogs (the print dialog among them, where Printer is chosen) get their OK or accept button.
            foreach (var printers in controls.OfType<ComboBox>().Where(c => Printer != null && c.Items.Contains(Printer))) printers.SelectedItem = Printer;
            var ok = buttons.FirstOrDefault(b => b.DialogResult == DialogResult.OK) ?? dialog.AcceptButton as Button;
            if (ok != null) ok.PerformClick();
        }
    }

    public void Dispose()
    {
        Answer = DialogResult.Yes;
        Form.Close();
        Application.DoEvents();
        Form.Dispose();
        answerer.Stop();
        answerer.Dispose();
    }
}
