// The host example, a stand-in for AutoCAD's program, for running this plug-in here. It loads the plug-in's dll as
// NETLOAD does, calls its IExtensionApplication.Initialize, shows the main window and runs the commands typed on
// standard input, one a line (and those given as arguments after the dll): the plug-in's CommandMethod names, and
//   ZOOM x1,y1,x2,y2   show that window          PAN dx,dy   move the view centre by dx,dy
//   IMAGES             list the raster images    VARS        print the system variables
//   WAIT [seconds]     keep the windows running  QUIT        end (also at the end of standard input)
// ZOOM and PAN end with CommandEnded "ZOOM". Words after a command name answer its prompts; while a message box
// or other modal dialog is open, a line names the button to click.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using AcStandIn;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

static class Program
{
    static readonly Dictionary<string, MethodInfo> commands = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
    static readonly Dictionary<Type, object> commandObjects = new Dictionary<Type, object>();
    static IExtensionApplication extension;
    static bool running;

    [STAThread]
    static int Main(string[] args)
    {
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException);
        Application.ThreadException += (s, e) => Console.Error.WriteLine("Unhandled exception: " + e.Exception);
        string dll = args.FirstOrDefault(a => a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase)) ?? DefaultPlugin();
        if (!File.Exists(dll))
        {
            Console.Error.WriteLine("Plug-in not found: " + dll + "\nUsage: mono Host.exe path/to/GIrudia.dll [commands...] < commands.txt");
            return 1;
        }
        MainForm.Instance.Show();
        NetLoad(Path.GetFullPath(dll));
        foreach (var arg in args.Where(a => a != dll)) CommandLine.Post(arg);
        new Thread(() =>
        {
            string line;
            while ((line = Console.In.ReadLine()) != null) CommandLine.Post(line);
            CommandLine.EndInput();
        }) { IsBackground = true }.Start();
        var timer = new System.Windows.Forms.Timer { Interval = 50 };
        timer.Tick += (s, e) => RunNext();
        timer.Start();
        Application.Run(MainForm.Instance);
        Quit();
        return 0;
    }

    /// <summary>The plug-in built beside the host, or src/GIrudia's build output.</summary>
    static string DefaultPlugin()
    {
        string dir = AppDomain.CurrentDomain.BaseDirectory;
        var candidates = new[] { "GIrudia.dll", "G_Irudia.dll", "../../../../../src/GIrudia/bin/Debug/net48/GIrudia.dll" }
            .Select(name => Path.GetFullPath(Path.Combine(dir, name)));
        return candidates.FirstOrDefault(File.Exists) ?? candidates.Last();
    }

    /// <summary>Loads the assembly, registers its commands and initializes its extension application.</summary>
    static void NetLoad(string path)
    {
        Console.WriteLine("NETLOAD " + path);
        var assembly = Assembly.LoadFrom(path);
        Type[] types;
        try { types = assembly.GetTypes(); }
        catch (ReflectionTypeLoadException e) { types = e.Types.Where(t => t != null).ToArray(); }
        var commandClasses = assembly.GetCustomAttributes<CommandClassAttribute>().Select(a => a.Type).ToArray();
        foreach (var type in commandClasses.Length > 0 ? commandClasses : types)
        {
            // A type or method whose signature needs an assembly Mono lacks (WPF) can't be read: it holds no command.
            try
            {
                foreach (var method in type.GetMethods(BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance | BindingFlags.DeclaredOnly))
                    try { foreach (var attribute in method.GetCustomAttributes<CommandMethodAttribute>()) commands[attribute.GlobalName] = method; }
                    catch (System.Exception e) when (e is FileNotFoundException || e is TypeLoadException) { }
            }
            catch (System.Exception e) when (e is FileNotFoundException || e is TypeLoadException) { }
        }
        Console.WriteLine("Commands: " + string.Join(", ", commands.Keys.OrderBy(k => k)));
        var applicationType = assembly.GetCustomAttribute<ExtensionApplicationAttribute>()?.Type
            ?? types.FirstOrDefault(t => typeof(IExtensionApplication).IsAssignableFrom(t) && !t.IsAbstract);
        if (applicationType == null) return;
        try
        {
            extension = (IExtensionApplication)Activator.CreateInstance(applicationType);
            extension.Initialize();
        }
        catch (System.Exception e) { Console.Error.WriteLine("Initialize failed: " + e); }
    }

    /// <summary>Runs the next typed line, unless a command or a prompt is still under way.</summary>
    static void RunNext()
    {
        if (running || CommandLine.Prompting)
        {
            AnswerDialog();
            return;
        }
        if (!CommandLine.TryTake(out var line))
        {
            if (CommandLine.Ended) Quit();
            return;
        }
        running = true;
        // Run after this tick returns, so the timer keeps ticking (AnswerDialog) while the command shows a dialog.
        MainForm.Instance.BeginInvoke((Action)(() =>
        {
            try { Run(line.Trim()); }
            catch (TargetInvocationException e) { Console.Error.WriteLine(e.InnerException); }
            catch (System.Exception e) { Console.Error.WriteLine("Error: " + e.Message); }
            finally { running = false; }
        }));
    }

    /// <summary>While a modal dialog (a message box) is open, a typed line clicks its button of that name.</summary>
    static void AnswerDialog()
    {
        var dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
        if (dialog == null || !CommandLine.TryTake(out var line)) return;
        var buttons = Buttons(dialog).ToList();
        var button = buttons.FirstOrDefault(b => b.Text.Replace("&", "").Equals(line.Trim(), StringComparison.OrdinalIgnoreCase));
        Console.WriteLine("Dialog \"" + dialog.Text + "\": " + line);
        if (button != null) button.PerformClick();
        else Console.WriteLine("Answer with one of its buttons: " + string.Join(", ", buttons.Select(b => b.Text.Replace("&", ""))));
    }

    static IEnumerable<Button> Buttons(Control control)
        => control.Controls.Cast<Control>().SelectMany(c => c is Button b ? new[] { b } : Buttons(c));

    static void Run(string line)
    {
        if (line.Length == 0 || line == "\u001b" || line.Equals("esc", StringComparison.OrdinalIgnoreCase)) return;
        Console.WriteLine("Command: " + line);
        int space = line.IndexOf(' ');
        string name = space < 0 ? line : line.Substring(0, space), rest = space < 0 ? "" : line.Substring(space + 1).Trim();
        var doc = AcApp.DocumentManager.MdiActiveDocument;
        switch (name.ToUpperInvariant())
        {
            case "ZOOM":
                var corners = Numbers(rest, 4);
                doc.Editor.SetCurrentView(new ViewTableRecord
                {
                    CenterPoint = new Point2d((corners[0] + corners[2]) / 2, (corners[1] + corners[3]) / 2),
                    Width = Math.Abs(corners[2] - corners[0]),
                    Height = Math.Abs(corners[3] - corners[1]),
                });
                doc.OnCommandEnded("ZOOM");
                break;
            case "PAN":
                var offset = Numbers(rest, 2);
                var view = doc.Editor.GetCurrentView();
                view.CenterPoint = new Point2d(view.CenterPoint.X + offset[0], view.CenterPoint.Y + offset[1]);
                doc.Editor.SetCurrentView(view);
                doc.OnCommandEnded("ZOOM");
                break;
            case "IMAGES": ListImages(doc.Database); break;
            case "VARS":
                foreach (var variable in AcApp.VariableNames)
                    Console.WriteLine(string.Format(CultureInfo.InvariantCulture, "{0} = {1}", variable, AcApp.GetSystemVariable(variable)));
                break;
            case "WAIT":
                var end = DateTime.Now.AddSeconds(rest.Length == 0 ? 1 : double.Parse(rest, CultureInfo.InvariantCulture));
                while (DateTime.Now < end) { Application.DoEvents(); Thread.Sleep(20); }
                break;
            case "QUIT": Quit(); break;
            default:
                if (!commands.TryGetValue(name, out var method)) { Console.WriteLine("Unknown command \"" + name.ToUpperInvariant() + "\"."); break; }
                foreach (var word in rest.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Reverse()) CommandLine.PostFirst(word);
                object target = null;
                if (!method.IsStatic && !commandObjects.TryGetValue(method.DeclaringType, out target))
                    commandObjects[method.DeclaringType] = target = Activator.CreateInstance(method.DeclaringType);
                method.Invoke(target, null);
                doc.OnCommandEnded(method.GetCustomAttributes<CommandMethodAttribute>().First().GlobalName.ToUpperInvariant());
                break;
        }
    }

    static double[] Numbers(string text, int count)
    {
        var numbers = text.Split(new[] { ',', ' ' }, StringSplitOptions.RemoveEmptyEntries)
            .Select(n => double.Parse(n, CultureInfo.InvariantCulture)).ToArray();
        if (numbers.Length != count) throw new FormatException(count + " numbers expected, separated by commas.");
        return numbers;
    }

    /// <summary>Prints the raster images of model space, bottom of the draw order first.</summary>
    static void ListImages(Database db)
    {
        int count = 0;
        using (var transaction = db.TransactionManager.StartTransaction())
        {
            var modelSpace = (BlockTableRecord)transaction.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
            foreach (var id in modelSpace)
            {
                if (!(transaction.GetObject(id, OpenMode.ForRead) is RasterImage image)) continue;
                var definition = (RasterImageDef)transaction.GetObject(image.ImageDefId, OpenMode.ForRead);
                var o = image.Orientation;
                Console.WriteLine(string.Format(CultureInfo.InvariantCulture, "  {0}: {1}  ({2},{3})-({4},{5}){6}", ++count, definition.SourceFileName,
                    o.Origin.X, o.Origin.Y, o.Origin.X + o.Xaxis.X + o.Yaxis.X, o.Origin.Y + o.Xaxis.Y + o.Yaxis.Y,
                    (image.DisplayOptions & ImageDisplayOptions.Transparent) != 0 ? "  transparent" : ""));
            }
        }
        Console.WriteLine(count + " raster image(s).");
    }

    static void Quit()
    {
        try { extension?.Terminate(); }
        catch (System.Exception e) { Console.Error.WriteLine("Terminate failed: " + e.Message); }
        Console.Out.Flush();
        Environment.Exit(0);
    }
}
