// A stand-in for AutoCAD's .NET API (Autodesk.AutoCAD.ApplicationServices and .Core), for running this plug-in
// here: only the members it calls. One drawing is open; its view (VIEWCTR, VIEWSIZE) lives in the document and
// SCREENSIZE is the size of the main window's drawing area.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using AcStandIn;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Runtime;
using AcException = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public delegate void CommandEventHandler(object sender, CommandEventArgs e);

    public class CommandEventArgs : EventArgs
    {
        public CommandEventArgs(string globalCommandName) { GlobalCommandName = globalCommandName; }
        public string GlobalCommandName { get; }
    }

    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);

    public class DocumentCollectionEventArgs : EventArgs
    {
        public DocumentCollectionEventArgs(Document document) { Document = document; }
        public Document Document { get; }
    }

    public sealed class DocumentLock : IDisposable
    {
        public void Dispose() { }
    }

    public class TransactionManager : DatabaseServices.TransactionManager
    {
    }

    public class Document
    {
        internal Document(string name)
        {
            Name = name;
            Database = new Database { TransactionManager = TransactionManager };
            Editor = new Editor(this);
        }

        public string Name { get; }
        public Database Database { get; }
        public Editor Editor { get; }
        public TransactionManager TransactionManager { get; } = new TransactionManager();
        public Hashtable UserData { get; } = new Hashtable();
        public DocumentLock LockDocument() => new DocumentLock();

        /// <summary>Queues the text on the command line: Escape cancels a pending prompt, other text runs as typed.</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
        {
            if (command.IndexOf('\u001b') >= 0) CommandLine.PostFirst("\u001b");
            else CommandLine.Post(command.TrimEnd(' ', '\n', '\r'));
        }

        public event CommandEventHandler CommandEnded;
        internal void OnCommandEnded(string globalCommandName) => CommandEnded?.Invoke(this, new CommandEventArgs(globalCommandName));
#pragma warning disable CS0067 // The view changes only by commands here (ZOOM, PAN, the plug-in's), which end with CommandEnded.
        public event EventHandler ViewChanged;
#pragma warning restore CS0067

        // The view of the drawing: its centre and height in drawing units (a new metric drawing shows an A4 sheet).
        internal Point3d ViewCenter { get; set; } = new Point3d(210, 148.5, 0);
        internal double ViewSize { get; set; } = 297;
    }

    public class DocumentCollection : IEnumerable
    {
        readonly List<Document> documents = new List<Document>();
        internal DocumentCollection() { documents.Add(new Document("Drawing1.dwg")); }
        public Document MdiActiveDocument => documents.Count > 0 ? documents[0] : null;
        public int Count => documents.Count;
        public IEnumerator GetEnumerator() => documents.GetEnumerator();
#pragma warning disable CS0067 // One drawing is open from the start and stays open: no document comes or goes.
        public event DocumentCollectionEventHandler DocumentCreated;
        public event DocumentCollectionEventHandler DocumentToBeDestroyed;
#pragma warning restore CS0067
    }

    /// <summary>AutoCAD's application (acmgd): dialogs and menus.</summary>
    public static class Application
    {
        /// <summary>The loaded menu groups (the toolbars of .mns files).</summary>
        public static AcadMenuGroups MenuGroups { get; } = new AcadMenuGroups();

        public static void ShowModelessDialog(Form formToShow) => formToShow.Show(MainForm.Instance);
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    /// <summary>AutoCAD's core application (accoremgd): documents, main window and system variables.</summary>
    public static class Application
    {
        static readonly Dictionary<string, object> variables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            ["CVPORT"] = (short)2, ["IMAGEFRAME"] = (short)1, ["MENUBAR"] = (short)1,
        };
        static readonly string[] viewVariables = { "VIEWCTR", "VIEWSIZE", "SCREENSIZE" };

        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
        public static Windows.Window MainWindow { get; } = new Windows.Window(() => MainForm.Instance);

        /// <summary>The names GetSystemVariable answers (the view variables first).</summary>
        internal static IEnumerable<string> VariableNames { get { foreach (var v in viewVariables) yield return v; foreach (var v in variables.Keys) yield return v; } }

        public static object GetSystemVariable(string name)
        {
            var doc = DocumentManager.MdiActiveDocument;
            switch (name.ToUpperInvariant())
            {
                case "VIEWCTR": return doc.ViewCenter;
                case "VIEWSIZE": return doc.ViewSize;
                case "SCREENSIZE": var size = MainForm.DrawingSize; return new Point2d(size.Width, size.Height);
            }
            return variables.TryGetValue(name, out var value) ? value : throw new AcException(ErrorStatus.InvalidInput);
        }

        /// <summary>Sets a variable, converting the value to the variable's type; the view variables are read-only.</summary>
        public static void SetSystemVariable(string name, object value)
        {
            if (!variables.TryGetValue(name, out var old)) throw new AcException(ErrorStatus.InvalidInput);
            variables[name] = Convert.ChangeType(value, old.GetType());
            MainForm.Redraw();
        }
    }
}
