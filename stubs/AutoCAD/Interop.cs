// A stand-in for AutoCAD's COM menu objects (Autodesk.AutoCAD.Interop: AcadMenuGroups ...), for running this
// plug-in here: only the members it calls. MenuGroups.Load reads the toolbars of a legacy .mns menu file:
//   ***MENUGROUP=name
//   ***TOOLBARS
//   **ALIAS
//   ID_Bar  [_Toolbar("name", _Floating, _Show, 0, 0, 1)]
//   ID_Btn  [_Button("label", "small.bmp", "large.bmp")]^C^CCOMMAND     (image names quoted or not)
// Each toolbar is a strip in the main window; a button sends its macro to the command line (^C cancels a prompt,
// ; is Enter).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using AcStandIn;

namespace Autodesk.AutoCAD.Interop
{
    public class AcadMenuGroups
    {
        readonly List<AcadMenuGroup> groups = new List<AcadMenuGroup>
        {
            new AcadMenuGroup("ACAD", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "acad.cuix")),
        };
        public int Count => groups.Count;
        public AcadMenuGroup Item(object index)
            => index is string name ? groups.First(g => g.Name.Equals(name, StringComparison.OrdinalIgnoreCase)) : groups[Convert.ToInt32(index)];

        static readonly Regex toolbarPattern = new Regex(@"\[_Toolbar\(""([^""]*)""([^\]]*)\]", RegexOptions.IgnoreCase);
        static readonly Regex buttonPattern = new Regex(@"\[_Button\(""([^""]*)""\s*,\s*""?([^"",)]*)""?[^\]]*\](.*)$", RegexOptions.IgnoreCase);

        public AcadMenuGroup Load(string menuFileName, object baseMenu = null)
        {
            var group = new AcadMenuGroup(Path.GetFileNameWithoutExtension(menuFileName), Path.GetFullPath(menuFileName));
            var shown = new List<AcadToolbar>();
            AcadToolbar toolbar = null;
            bool inToolbars = false;
            foreach (var line in File.ReadAllLines(menuFileName).Select(l => l.Trim()))
            {
                if (line.StartsWith("***MENUGROUP=", StringComparison.OrdinalIgnoreCase)) group.Name = line.Substring(13).Trim();
                else if (line.StartsWith("***")) { inToolbars = line.Equals("***TOOLBARS", StringComparison.OrdinalIgnoreCase); toolbar = null; }
                else if (!inToolbars || line.StartsWith("//")) continue;
                else if (line.StartsWith("**")) group.Toolbars.List.Add(toolbar = new AcadToolbar(line.Substring(2).Trim()));
                else if (toolbar != null && toolbarPattern.Match(line) is var bar && bar.Success)
                {
                    toolbar.Name = bar.Groups[1].Value;
                    if (bar.Groups[2].Value.IndexOf("_Show", StringComparison.OrdinalIgnoreCase) >= 0) shown.Add(toolbar);
                }
                else if (toolbar != null && buttonPattern.Match(line) is var button && button.Success)
                    toolbar.Buttons.Add(Tuple.Create(button.Groups[1].Value, button.Groups[2].Value, button.Groups[3].Value.Trim()));
            }
            groups.Add(group);
            foreach (var bar in shown) bar.Visible = true;
            return group;
        }
    }

    public class AcadMenuGroup
    {
        internal AcadMenuGroup(string name, string menuFileName) { Name = name; MenuFileName = menuFileName; }
        public string Name { get; internal set; }
        public string MenuFileName { get; }
        public AcadToolbars Toolbars { get; } = new AcadToolbars();
    }

    public class AcadToolbars
    {
        internal List<AcadToolbar> List { get; } = new List<AcadToolbar>();
        public int Count => List.Count;
        public AcadToolbar Item(object index)
            => index is string name ? List.First(t => t.Name.Equals(name, StringComparison.OrdinalIgnoreCase)) : List[Convert.ToInt32(index)];
    }

    public class AcadToolbar
    {
        bool visible;
        internal AcadToolbar(string name) { Name = name; }
        public string Name { get; internal set; }
        /// <summary>Label, image file and macro of each button.</summary>
        internal List<Tuple<string, string, string>> Buttons { get; } = new List<Tuple<string, string, string>>();
        public bool Visible
        {
            get => visible;
            set { visible = value; MainForm.Instance.ShowToolbar(this); }
        }
    }
}
