// Part of the stand-in for AutoCAD, for running this plug-in here (not AutoCAD's API): the main window that shows
// the drawing (raster images in draw order, image frames, temporary vectors) and the menu toolbars, and the
// command line that the host feeds with typed lines and the prompts read.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Interop;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace AcStandIn
{
    /// <summary>Lines typed for the command line, read by the host's command loop and by prompts.</summary>
    public static class CommandLine
    {
        static readonly LinkedList<string> lines = new LinkedList<string>();
        static volatile bool inputEnded;
        static int prompting;

        public static void Post(string line) { lock (lines) lines.AddLast(line); }
        public static void PostFirst(string line) { lock (lines) lines.AddFirst(line); }

        /// <summary>Called when standard input ends: prompts then cancel, and the host quits once all lines ran.</summary>
        public static void EndInput() => inputEnded = true;
        public static bool Ended { get { lock (lines) return inputEnded && lines.Count == 0; } }

        /// <summary>True while a prompt waits for its answer (the host then leaves the lines to it).</summary>
        public static bool Prompting => prompting > 0;

        public static bool TryTake(out string line)
        {
            lock (lines)
            {
                line = lines.First?.Value;
                if (line == null) return false;
                lines.RemoveFirst();
                return true;
            }
        }

        /// <summary>The next line for a prompt, keeping the windows alive meanwhile; null once input has ended.</summary>
        public static string ReadPromptLine()
        {
            prompting++;
            try
            {
                while (true)
                {
                    if (TryTake(out var line)) return line;
                    if (Ended) return null;
                    Application.DoEvents();
                    Thread.Sleep(10);
                }
            }
            finally { prompting--; }
        }
    }

    /// <summary>The stand-in's main window: toolbars on top, the drawing below.</summary>
    public sealed class MainForm : Form
    {
        public const string Title = "AutoCAD stand-in - [Drawing1.dwg]";
        static MainForm instance;
        public static MainForm Instance => instance ?? (instance = new MainForm());

        readonly Panel area = new DrawingArea { Dock = DockStyle.Fill, BackColor = Color.FromArgb(33, 40, 48) };
        readonly Label status = new Label { Dock = DockStyle.Bottom, Height = 20 };
        readonly Dictionary<AcadToolbar, ToolStrip> toolbars = new Dictionary<AcadToolbar, ToolStrip>();

        class DrawingArea : Panel { public DrawingArea() { DoubleBuffered = true; ResizeRedraw = true; } }

        MainForm()
        {
            Text = Title;
            ClientSize = new Size(1024, 700);
            Controls.Add(area);
            Controls.Add(status);
            area.Paint += PaintDrawing;
            area.MouseMove += (s, e) => AcApp.DocumentManager.MdiActiveDocument.Editor.OnPointMonitor();
        }

        /// <summary>The drawing area in pixels (SCREENSIZE); a default size while there is no window.</summary>
        internal static Size DrawingSize => instance == null ? new Size(1024, 640) : instance.area.ClientSize;

        internal static void Redraw()
        {
            if (instance == null || instance.IsDisposed) return;
            if (instance.InvokeRequired) instance.BeginInvoke((Action)instance.area.Invalidate);
            else instance.area.Invalidate();
        }

        internal void ShowToolbar(AcadToolbar toolbar)
        {
            if (!toolbars.TryGetValue(toolbar, out var strip))
            {
                toolbars[toolbar] = strip = new ToolStrip { Dock = DockStyle.Top, Text = toolbar.Name };
                foreach (var button in toolbar.Buttons)
                {
                    var item = new ToolStripButton(button.Item1) { ToolTipText = button.Item1, DisplayStyle = ToolStripItemDisplayStyle.ImageAndText };
                    if (File.Exists(button.Item2)) item.Image = Image.FromFile(button.Item2);
                    string macro = button.Item3, text = Regex.Replace(macro, @"\^C", "", RegexOptions.IgnoreCase).Replace(';', ' ').Trim();
                    item.Click += (s, e) =>
                    {
                        if (macro.StartsWith("^C", StringComparison.OrdinalIgnoreCase)) CommandLine.Post("\u001b");
                        CommandLine.Post(text);
                    };
                    strip.Items.Add(item);
                }
                Controls.Add(strip);
            }
            strip.Visible = toolbar.Visible;
        }

        void PaintDrawing(object sender, PaintEventArgs e)
        {
            var doc = AcApp.DocumentManager.MdiActiveDocument;
            var size = area.ClientSize;
            double scale = size.Height / doc.ViewSize;
            PointF ToScreen(double x, double y) => new PointF((float)((x - doc.ViewCenter.X) * scale + size.Width / 2.0),
                                                                (float)(size.Height / 2.0 - (y - doc.ViewCenter.Y) * scale));
            bool frames = Convert.ToInt32(AcApp.GetSystemVariable("IMAGEFRAME")) != 0;
            var modelSpace = (BlockTableRecord)SymbolUtilityServices.GetBlockModelSpaceId(doc.Database).Target;
            foreach (var image in modelSpace.Select(id => id.Target).OfType<RasterImage>())
            {
                var o = image.Orientation;
                PointF lowerLeft = ToScreen(o.Origin.X, o.Origin.Y),
                       lowerRight = ToScreen(o.Origin.X + o.Xaxis.X, o.Origin.Y + o.Xaxis.Y),
                       upperLeft = ToScreen(o.Origin.X + o.Yaxis.X, o.Origin.Y + o.Yaxis.Y),
                       upperRight = ToScreen(o.Origin.X + o.Xaxis.X + o.Yaxis.X, o.Origin.Y + o.Xaxis.Y + o.Yaxis.Y);
                if (image.ShowImage && image.ImageDefId.Target is RasterImageDef def && def.Picture != null)
                    e.Graphics.DrawImage(def.Picture, new[] { upperLeft, upperRight, lowerLeft });
                if (frames) e.Graphics.DrawPolygon(Pens.White, new[] { lowerLeft, lowerRight, upperRight, upperLeft });
            }
            foreach (var vector in doc.Editor.Vectors)
                using (var pen = new Pen(vector.Item3 >= 1 && vector.Item3 <= 7 ? aciColors[vector.Item3] : Color.Yellow))
                    e.Graphics.DrawLine(pen, ToScreen(vector.Item1.X, vector.Item1.Y), ToScreen(vector.Item2.X, vector.Item2.Y));
            status.Text = $"VIEWCTR {doc.ViewCenter}  VIEWSIZE {doc.ViewSize:0.###}  SCREENSIZE {size.Width}x{size.Height}";
        }

        static readonly Color[] aciColors = { Color.Black, Color.Red, Color.Yellow, Color.Lime, Color.Cyan, Color.Blue, Color.Magenta, Color.White };
    }
}
