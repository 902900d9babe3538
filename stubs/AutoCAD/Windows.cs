// A stand-in for AutoCAD's .NET API (Autodesk.AutoCAD.Windows), for running this plug-in here: only the members
// it calls. The main window is the stand-in's window; a palette set is a tool window showing its controls.
using System;
using System.Drawing;
using System.Windows.Forms;
using AcStandIn;

namespace Autodesk.AutoCAD.Windows
{
    public class Window
    {
        readonly Func<Form> form;
        internal Window(Func<Form> form) { this.form = form; }
        internal Form Form => form();
        public string Text { get => Form.Text; set => Form.Text = value; }
        public bool Visible { get => Form.Visible; set { if (value) Form.Show(); else Form.Hide(); } }
        public Size Size { get => Form.Size; set => Form.Size = value; }
    }

    public class Palette
    {
        internal Palette(string name) { Name = name; }
        public string Name { get; }
    }

    /// <summary>A window owned by the main window, filled by its palette. Closing it hides it, as AutoCAD's palettes do.</summary>
    public class PaletteSet : Window
    {
        public PaletteSet(string name) : base(CreateForm(name)) { }

        static Func<Form> CreateForm(string name)
        {
            var form = new Form
            {
                Text = name, FormBorderStyle = FormBorderStyle.SizableToolWindow, ShowInTaskbar = false,
                StartPosition = FormStartPosition.Manual, Location = new Point(20, 60), Size = new Size(300, 600),
                Owner = MainForm.Instance,
            };
            form.FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; form.Hide(); } };
            return () => form;
        }

        public Palette Add(string name, Control control)
        {
            control.Dock = DockStyle.Fill;
            Form.Controls.Add(control);
            return new Palette(name);
        }
    }
}
