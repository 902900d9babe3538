// A stand-in for AutoCAD's .NET API (Autodesk.AutoCAD.EditorInput), for running this plug-in here: only the
// members it calls. Prompts read the host's command line: a point is typed as x,y (or x,y,z); an empty line,
// "esc" or an Escape sent by SendStringToExecute cancels.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using AcStandIn;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    /// <summary>
    /// Only OK and Cancel exist here. AutoCAD's enumeration also has Error, Keyword, None and
    /// others, which GetPoint here never returns.
    /// </summary>
    public enum PromptStatus { OK = 5100, Cancel = -5002 }

    public class PromptPointOptions
    {
        public PromptPointOptions(string message) { Message = message; }
        public string Message { get; set; }
    }

    public class PromptPointResult
    {
        internal PromptPointResult(PromptStatus status, Point3d value) { Status = status; Value = value; }
        public PromptStatus Status { get; }
        public Point3d Value { get; }
    }

    public delegate void PointMonitorEventHandler(object sender, PointMonitorEventArgs e);

    public class PointMonitorEventArgs : EventArgs
    {
    }

    public class Editor
    {
        internal Editor(Document document) { Document = document; }
        public Document Document { get; }
        public ObjectId CurrentViewportObjectId
        {
            get
            {
                var viewport = Document.Database.CurrentViewport;
                viewport.ViewCenter = new Point2d(Document.ViewCenter.X, Document.ViewCenter.Y);
                viewport.ViewHeight = Document.ViewSize;
                return viewport.ObjectId;
            }
        }

        /// <summary>Temporary vectors (from, to, colour) shown until the view changes.</summary>
        internal List<Tuple<Point3d, Point3d, int>> Vectors { get; } = new List<Tuple<Point3d, Point3d, int>>();

        public event PointMonitorEventHandler PointMonitor;
        internal void OnPointMonitor() => PointMonitor?.Invoke(this, new PointMonitorEventArgs());

        public void WriteMessage(string message, params object[] parameter)
        {
            Console.Write(parameter.Length > 0 ? string.Format(message, parameter) : message);
            Console.Out.Flush();
        }

        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            while (true)
            {
                WriteMessage("\n" + options.Message.TrimStart('\n') + " ");
                string line = CommandLine.ReadPromptLine();
                if (Console.IsInputRedirected) Console.WriteLine(line == "\u001b" ? "*Cancel*" : line);
                line = line?.Trim();
                if (line == null || line.Length == 0 || line == "\u001b" || line.Equals("esc", StringComparison.OrdinalIgnoreCase))
                    return new PromptPointResult(PromptStatus.Cancel, new Point3d(0, 0, 0));
                var parts = line.Split(',');
                var numbers = new double[3];
                if (parts.Length >= 2 && parts.Length <= 3 && parts.Select((p, i) => double.TryParse(p.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out numbers[i])).All(ok => ok))
                    return new PromptPointResult(PromptStatus.OK, new Point3d(numbers[0], numbers[1], numbers[2]));
                WriteMessage("\nPoint or option keyword required.");
            }
        }

        /// <summary>
        /// drawHighlighted is ignored here; AutoCAD draws the vector highlighted when it is true.
        /// </summary>
        public void DrawVector(Point3d from, Point3d to, int color, bool drawHighlighted)
        {
            Vectors.Add(Tuple.Create(from, to, color));
            MainForm.Redraw();
        }

        public ViewTableRecord GetCurrentView()
        {
            var size = MainForm.DrawingSize;
            return new ViewTableRecord
            {
                CenterPoint = new Point2d(Document.ViewCenter.X, Document.ViewCenter.Y),
                Height = Document.ViewSize,
                Width = Document.ViewSize * size.Width / size.Height,
            };
        }

        /// <summary>Shows the view's window whole: VIEWSIZE becomes its height, or more when it is wider than the screen.</summary>
        public void SetCurrentView(ViewTableRecord value)
        {
            var size = MainForm.DrawingSize;
            Document.ViewCenter = new Point3d(value.CenterPoint.X, value.CenterPoint.Y, 0);
            Document.ViewSize = Math.Max(value.Height, value.Width * size.Height / size.Width);
            Vectors.Clear();
            MainForm.Redraw();
        }

        /// <summary>
        /// Does nothing here. In AutoCAD it makes a paper-space viewport current.
        /// </summary>
        public void SwitchToModelSpace() { }
        public void UpdateScreen() => MainForm.Redraw();
    }
}
