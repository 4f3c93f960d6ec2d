// Stands in for the native editing engine's kernel COM wrapper (LMHypKernelWrp5): the elements of a page, their
// links, and the kernel that edits, shows, saves and plays the current page. Plain: no renderer is rebuilt.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;

namespace LMHypKernelWrp5
{
    public delegate void KernelEventHandler();

    public class ILMKernel { }

    public class CLMBranch
    {
        public string Target { get; set; } = "";
    }

    public class CLMToolTip
    {
        public string Text { get; set; } = "";
    }

    /// <summary>An element of a page. Its public read/write properties are what a page file stores.</summary>
    public class CLMObject
    {
        internal static readonly string[] Codes = { "LMBUT", "LMIMG", "LMTXT", "LMFLC", "LMSND", "LMCOUN" };
        static readonly string[] Prefixes = { "Button", "Image", "Text", "Animation", "Sound", "Counter" };
        internal CLMKernel Kernel;
        internal object Owner;
        /// <summary>Image file of an image, text of a text, caption of a button.</summary>
        internal string Source = "";
        readonly CLMBranch[] branches = { new CLMBranch(), new CLMBranch() };
        readonly CLMToolTip tip = new CLMToolTip();
        readonly Dictionary<int, string> actions = new Dictionary<int, string>();

        internal CLMObject(string code) { TypeCode = code; }

        public string ObjectName { get; set; } = "";
        public string TypeCode { get; private set; }
        public int x { get; set; }
        public int y { get; set; }
        public int w { get; set; }
        public int h { get; set; }
        public int Visible { get; set; } = 1;

        internal int TypeIndex => Array.IndexOf(Codes, TypeCode);
        internal string Prefix => Prefixes[TypeIndex];
        internal Rectangle Bounds => new Rectangle(x, y, w, h);
        internal string Link => branches[0].Target;

        internal static CLMObject Create(string code)
        {
            if (code == "LMFLC") return new LMHypAnimWRP5.CLMAnim();
            if (code == "LMSND") return new LMHypSoundWRP5.CLMSound();
            if (Array.IndexOf(Codes, code) < 0) throw new ArgumentException("Unknown element type " + code);
            return new CLMObject(code);
        }

        public void GetKernel(ref CLMKernel kernel) { kernel = Kernel; }

        public void GetDefaultWH(ref int w, ref int h)
        {
            Size s = DefaultSize();
            w = s.Width;
            h = s.Height;
        }

        internal virtual Size DefaultSize()
        {
            Size? image = TypeCode == "LMIMG" ? ImageSize(Source) : null;
            if (image.HasValue) return image.Value;
            switch (TypeCode)
            {
                case "LMBUT": return new Size(100, 30);
                case "LMIMG": return new Size(120, 90);
                case "LMTXT": return new Size(160, 40);
                default: return new Size(80, 24);
            }
        }

        internal static Size? ImageSize(string file)
        {
            Image image = CLMKernel.LoadImage(file);
            if (image == null) return null;
            using (image) return image.Size;
        }

        internal virtual string[] Events => new[] { "OnClick", "OnMouseOver", "OnMouseOut" };

        public void GetEventsName(ref string[] names) { names = Events; }

        public void GetEventsDescription(ref string[] descs)
        {
            descs = Events.Select(e => e == "OnClick" ? "When the element is clicked" : e == "OnMouseOver" ? "When the mouse enters the element"
                : e == "OnMouseOut" ? "When the mouse leaves the element" : e == "OnStart" ? "When the element starts playing"
                : "When the element stops playing").ToArray();
        }

        public string GetEventAction(int index) { string a; return actions.TryGetValue(index, out a) ? a : ""; }

        public void SetEventAction(int index, string action)
        {
            if (index < 0 || index >= Events.Length) throw new ArgumentOutOfRangeException(nameof(index));
            actions[index] = action ?? "";
        }

        public void GetBranch(int index, ref CLMBranch branch) { branch = branches[index]; }

        public void GetToolTip(ref CLMToolTip tip) { tip = this.tip; }

        public void SetWindowOwner(object hwnd) { Owner = hwnd; }

        internal void Write(StringBuilder sb)
        {
            sb.Append('[').Append(TypeCode).AppendLine("]");
            foreach (PropertyInfo p in Stored())
            {
                object v = p.GetValue(this, null);
                sb.Append(p.Name).Append('=').AppendLine(Esc(v is string[] ? string.Join("|", (string[])v) : Convert.ToString(v, CultureInfo.InvariantCulture)));
            }
            sb.Append("Source=").AppendLine(Esc(Source));
            sb.Append("Branch0=").AppendLine(Esc(branches[0].Target)).Append("Branch1=").AppendLine(Esc(branches[1].Target));
            sb.Append("ToolTip=").AppendLine(Esc(tip.Text));
            foreach (var a in actions) sb.Append("Action").Append(a.Key).Append('=').AppendLine(Esc(a.Value));
        }

        internal void Set(string key, string value)
        {
            value = value.Replace("\\n", "\n");
            if (key == "Source") Source = value;
            else if (key == "Branch0" || key == "Branch1") branches[key[6] - '0'].Target = value;
            else if (key == "ToolTip") tip.Text = value;
            else if (key.StartsWith("Action")) actions[int.Parse(key.Substring(6))] = value;
            else
            {
                PropertyInfo p = Stored().FirstOrDefault(q => q.Name == key);
                if (p == null) return;
                p.SetValue(this, p.PropertyType == typeof(string[]) ? value.Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries)
                    : Convert.ChangeType(value, p.PropertyType, CultureInfo.InvariantCulture), null);
            }
        }

        IEnumerable<PropertyInfo> Stored()
        {
            return GetType().GetProperties().Where(p => p.GetSetMethod() != null && p.GetIndexParameters().Length == 0);
        }

        static string Esc(string s) { return (s ?? "").Replace("\r", "").Replace("\n", "\\n"); }
    }

    /// <summary>The kernel of one document: the current page, its elements, selection, undo history and links.</summary>
    public class CLMKernel : ILMKernel
    {
        internal static readonly Dictionary<string, string> Folders = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        internal const string ClipFormat = "LMWebCreatorElements";
        static string clipboard;
        internal string RegKey, ExeDir = "", HelpFile = "";
        internal Control View;
        internal int Mode = 2, ExtentW = 640, ExtentH = 480;
        internal int AutoSave, GridVisible, GridActive, GridW = 10, GridH = 10, Compression, AutoLink = 1, DrawEffect = 1, InactiveDelay;
        internal Color GridColor = Color.Silver;
        internal List<string> Libraries = new List<string>();
        internal string PageFile = "", Title = "";
        internal List<CLMObject> Objects = new List<CLMObject>();
        internal bool Dirty;
        readonly List<CLMObject> sel = new List<CLMObject>();
        readonly List<string> undo = new List<string>();
        readonly Stack<string> back = new Stack<string>();
        bool events = true;
        string drag;
        Point dragAt;
        CLMObject editing;
        Timer idle;

        public event KernelEventHandler ElementSelectionChange, PageChange, PageSave, ElementModified;

        void Raise(KernelEventHandler e) { if (events && e != null) e(); }

        internal static string Norm(string path) { return (path ?? "").Replace('\\', Path.DirectorySeparatorChar); }

        internal static Image LoadImage(string file)
        {
            if (string.IsNullOrEmpty(file) || !File.Exists(Norm(file))) return null;
            try { return Image.FromFile(Norm(file)); } catch (Exception e) when (e is OutOfMemoryException || e is ArgumentException) { return null; }
        }

        // ---- setup and settings ----

        public void GetAppliactionLanguage(ref string lang)
        {
            lang = CultureInfo.CurrentUICulture.Name;
            if (lang.Length < 5) lang = "en-US";
        }

        public bool GetOpenFileInitialDirectory(string key, ref string path)
        {
            string p;
            path = Folders.TryGetValue(key, out p) ? p : Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            return path != "";
        }

        public void SetOpenFileInitialDirectory(string key, string path) { Folders[key] = path; }

        public int IsApplicationOptionSet(string name)
        {
            if (RegKey == null) return 0;
            using (RegistryKey k = Registry.CurrentUser.OpenSubKey(RegKey + "\\Options"))
                return k != null && Convert.ToInt32(k.GetValue(name, 0)) != 0 ? 1 : 0;
        }

        public void Help(int topic)
        {
            string file = Path.Combine(ExeDir, HelpFile);
            if (HelpFile != "" && File.Exists(Norm(file))) Start(file, topic.ToString());
        }

        internal static void Start(string program, string args)
        {
            try { System.Diagnostics.Process.Start(Norm(program), args); }
            catch (System.ComponentModel.Win32Exception) { }
        }

        public void SetAutoLink(int state) { AutoLink = state; }
        public void SetDrawEffect(int state) { DrawEffect = state; Invalidate(); }
        public void SetInactiveDelayTime(int seconds) { InactiveDelay = seconds; SetMode(Mode); }

        /// <summary>In play mode, a page left alone for the inactive delay goes back to the home page.</summary>
        internal void SetMode(int mode)
        {
            Mode = mode;
            if (idle != null) idle.Dispose();
            idle = null;
            if (mode == 0 && InactiveDelay > 0)
            {
                idle = new Timer { Interval = InactiveDelay * 1000 };
                idle.Tick += (s, e) => HomeClick();
                idle.Start();
            }
            Invalidate();
        }

        public void LocationChange() { Invalidate(); }
        public void Refresh() { Invalidate(); }
        public void RefreshClick() { Invalidate(); }
        void Invalidate() { if (View != null) View.Invalidate(); }

        public void DeactivateEvent()
        {
            events = false;
            SetMode(2);
            SetView(null);
        }

        public int ValidateOFNScnDrive(string[] files, int flag)
        {
            return files != null && files.Length > 0 && files.All(f => File.Exists(Norm(f))) ? 1 : 0;
        }

        public void GetDefaultPosition(ref int x, ref int y, int w, int h)
        {
            int px = Math.Max(0, (ExtentW - w) / 2), py = Math.Max(0, (ExtentH - h) / 2);
            while (Objects.Skip(1).Any(o => o != editing && o.x == px && o.y == py)) { px += 10; py += 10; }
            x = px;
            y = py;
        }

        public void ChooseSoundFromTemplate(object hwnd, ref string file)
        {
            string chosen = ChooseFromLibraries(hwnd, "Choose a sound from the libraries:", LMHypSoundWRP5.CLMSound.Extensions);
            if (chosen != null) file = chosen;
        }

        internal string ChooseFromLibraries(object owner, string prompt, params string[] extensions)
        {
            string[] files = Libraries.Where(d => Directory.Exists(Norm(d)))
                .SelectMany(d => Directory.GetFiles(Norm(d), "*", SearchOption.AllDirectories))
                .Where(f => extensions.Contains(Path.GetExtension(f).ToLowerInvariant())).OrderBy(f => f).ToArray();
            string value = files.FirstOrDefault() ?? "";
            return Ask.Show(owner, prompt, ref value, files, DialogResult.OK, DialogResult.Cancel) == DialogResult.OK && value != "" ? value : null;
        }

        // ---- the page ----

        internal static CLMObject Background(int w, int h)
        {
            CLMObject o = CLMObject.Create("LMIMG");
            o.ObjectName = "Background";
            o.w = w;
            o.h = h;
            return o;
        }

        internal static string PageText(string title, IEnumerable<CLMObject> objects)
        {
            var sb = new StringBuilder("LMPAG 1\n");
            sb.Append("Title=").AppendLine(title);
            foreach (CLMObject o in objects) o.Write(sb);
            return sb.ToString();
        }

        internal static List<CLMObject> ReadPage(string text, out string title)
        {
            var list = new List<CLMObject>();
            title = "";
            foreach (string line in text.Split('\n').Select(l => l.TrimEnd('\r')))
            {
                int eq = line.IndexOf('=');
                if (line.StartsWith("[") && line.EndsWith("]")) list.Add(CLMObject.Create(line.Substring(1, line.Length - 2)));
                else if (eq < 0) continue;
                else if (list.Count == 0 && line.StartsWith("Title=")) title = line.Substring(6);
                else if (list.Count > 0) list[list.Count - 1].Set(line.Substring(0, eq), line.Substring(eq + 1));
            }
            return list;
        }

        internal static List<CLMObject> ReadPageFile(string file, out string title)
        {
            title = Path.GetFileNameWithoutExtension(file);
            return File.Exists(Norm(file)) ? ReadPage(File.ReadAllText(Norm(file)), out title) : new List<CLMObject>();
        }

        string Snapshot() { return PageText(Title, Objects); }

        void Restore(string text)
        {
            // An element keeps its name when moved in the order and its place when renamed.
            var old = Objects;
            var chosen = sel.ToList();
            Objects = ReadPage(text, out Title);
            foreach (CLMObject o in Objects) o.Kernel = this;
            sel.Clear();
            sel.AddRange(chosen.Select(c => Objects.FirstOrDefault(o => o.ObjectName == c.ObjectName) ?? Objects.ElementAtOrDefault(old.IndexOf(c))).Where(o => o != null).Distinct());
        }

        internal void Load(string file, bool remember)
        {
            if (remember && PageFile != "" && PageFile != file) back.Push(PageFile);
            PageFile = file;
            Objects = ReadPageFile(file, out Title);
            if (Objects.Count == 0) Objects.Add(Background(ExtentW, ExtentH));
            foreach (CLMObject o in Objects) o.Kernel = this;
            sel.Clear();
            undo.Clear();
            Dirty = false;
            Invalidate();
            Raise(PageChange);
            Raise(ElementSelectionChange);
        }

        internal void SetExtent(int w, int h)
        {
            ExtentW = w;
            ExtentH = h;
            if (Objects.Count > 0) { Objects[0].w = w; Objects[0].h = h; }
            Invalidate();
        }

        internal void SavePage()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(Norm(PageFile))));
            File.WriteAllText(Norm(PageFile), Snapshot());
            Dirty = false;
            Raise(PageSave);
        }

        public string GetCurrentTitlePage() { return Title; }
        public string GetCurrentPageFilename() { return PageFile; }

        public int IsSave()
        {
            if (!Dirty || PageFile == "") return 1;
            if (AutoSave != 0) { SavePage(); return 1; }
            string none = null;
            DialogResult r = Ask.Show(View, "Save the changes to the page " + Title + "?", ref none, null, DialogResult.Yes, DialogResult.No, DialogResult.Cancel);
            if (r == DialogResult.Yes) SavePage();
            else if (r == DialogResult.No) Dirty = false; // No is the answer for these changes: it is not asked again
            return r == DialogResult.Yes ? 1 : r == DialogResult.No ? 2 : 0;
        }

        public void SaveClick() { if (PageFile != "") SavePage(); }

        public void PageModifyClick()
        {
            string title = Title;
            if (Ask.Show(View, "Page title:", ref title, null, DialogResult.OK, DialogResult.Cancel) != DialogResult.OK || title == Title) return;
            Begin();
            Title = title;
            Done();
            Raise(PageChange);
        }

        // ---- links ----

        string[] ProjectPages()
        {
            string dir = Path.GetDirectoryName(Norm(PageFile));
            return Directory.Exists(dir) ? Directory.GetFiles(dir, "*.pag", SearchOption.AllDirectories).Select(f => f.Substring(dir.Length + 1)).OrderBy(f => f).ToArray() : new string[0];
        }

        public void CreateNewPageAndSetLink(object hwnd, int flag)
        {
            if (sel.Count != 1 || PageFile == "") return;
            string dir = Path.GetDirectoryName(Norm(PageFile)), file;
            int n = 1;
            while (File.Exists(file = Path.Combine(dir, "page" + n + ".pag"))) n++;
            File.WriteAllText(file, PageText("Page " + n, new[] { Background(ExtentW, ExtentH) }));
            Begin();
            CLMBranch b = null;
            sel[0].GetBranch(0, ref b);
            b.Target = Path.GetFileName(file);
            Done();
        }

        public void LinkClick()
        {
            if (sel.Count == 0) return;
            string target = sel[0].Link;
            if (Ask.Show(View, "Link the selected elements to (a page of the project or an address):", ref target, ProjectPages(), DialogResult.OK, DialogResult.Cancel) != DialogResult.OK) return;
            Begin();
            foreach (CLMObject o in sel)
            {
                CLMBranch b = null;
                o.GetBranch(0, ref b);
                b.Target = target;
            }
            Done();
        }

        internal string Resolve(string target)
        {
            return target.EndsWith(".pag", StringComparison.OrdinalIgnoreCase) ? Path.Combine(Path.GetDirectoryName(PageFile), target) : null;
        }

        void Follow(CLMObject o)
        {
            string page = Resolve(o.Link);
            if (page != null && File.Exists(Norm(page))) Load(page, true);
        }

        public void BackClick() { if (back.Count > 0) Load(back.Pop(), false); }

        public void HomeClick()
        {
            string project = LMHypAppWRP5.CLMProject.Find(PageFile);
            if (project == null) return;
            var p = new LMHypAppWRP5.CLMProject();
            p.LoadFile(project);
            if (p.FirstPageFilename != "") Load(p.FirstPageFilename, true);
        }

        // ---- elements, selection, undo ----

        void Begin()
        {
            undo.Add(Snapshot());
            if (undo.Count > 100) undo.RemoveAt(0);
        }

        void Done(bool raise = true)
        {
            Dirty = true;
            Invalidate();
            if (raise) Raise(ElementModified);
        }

        void Select(IEnumerable<CLMObject> objects)
        {
            var list = objects.ToList();
            if (list.SequenceEqual(sel)) return;
            sel.Clear();
            sel.AddRange(list);
            Invalidate();
            Raise(ElementSelectionChange);
        }

        /// <summary>The selected elements that can be moved, cut or deleted: all but the page background.</summary>
        List<CLMObject> Movable() { return sel.Where(o => Objects.IndexOf(o) > 0).ToList(); }

        CLMObject Find(string name) { return Objects.FirstOrDefault(o => o.ObjectName == name); }

        string UniqueName(string prefix)
        {
            int n = 1;
            while (Find(prefix + n) != null) n++;
            return prefix + n;
        }

        public int GetNSelect() { return sel.Count; }
        public int IsUndoEnable() { return undo.Count > 0 ? 1 : 0; }

        public void GetListObjectNameFull(ref string[] names, ref int[] states, ref int[] images, int w, int h)
        {
            names = Objects.Select(o => o.ObjectName).ToArray();
            states = Objects.Select(o => o.Visible != 0 ? 1 : 0).ToArray();
            images = Objects.Select(o => o.TypeIndex).ToArray();
        }

        public void GetListNameSelect(ref string[] names) { names = sel.Select(o => o.ObjectName).ToArray(); }

        public void SetListNameSelect(string[] names)
        {
            sel.Clear();
            if (names != null) sel.AddRange(Objects.Where(o => names.Contains(o.ObjectName)));
            Invalidate();
        }

        public void OrderObjects(string[] names)
        {
            if (names == null || Objects.Count == 0) return;
            var order = names.Reverse().Select(Find).Where(o => o != null && o != Objects[0]).Distinct().ToList();
            Begin();
            Objects = Objects.Where(o => !order.Contains(o)).Concat(order).ToList();
            Done(false);
        }

        public void SetVisibleStateToObject(string name, int state)
        {
            CLMObject o = Find(name);
            if (o == null) return;
            Begin();
            o.Visible = state != 0 ? 1 : 0;
            Done(false);
        }

        public void UnSelectAll() { Select(new CLMObject[0]); }
        public void SelectAllClick() { Select(Objects.Skip(1)); }

        public void AddObject(string code)
        {
            Insert(NewElement(code, ""), code == "LMFLC" || code == "LMSND" || code == "LMCOUN");
        }

        internal CLMObject NewElement(string code, string source)
        {
            CLMObject o = CLMObject.Create(code);
            o.Kernel = this;
            o.ObjectName = UniqueName(o.Prefix);
            o.Source = source;
            return o;
        }

        internal void Insert(CLMObject o, bool dialog)
        {
            string before = Snapshot();
            o.Kernel = this;
            if (o.w == 0) { int w = 0, h = 0, x = 0, y = 0; o.GetDefaultWH(ref w, ref h); GetDefaultPosition(ref x, ref y, w, h); o.x = x; o.y = y; o.w = w; o.h = h; }
            Objects.Add(o);
            if (dialog && !OpenDialog(o)) { Restore(before); Invalidate(); return; }
            undo.Add(before);
            Done();
            Select(new[] { o });
        }

        public void ElementsModifyClick()
        {
            if (sel.Count != 1) return;
            CLMObject o = sel[0];
            string before = Snapshot();
            bool ok;
            if (o.TypeIndex >= 3) ok = OpenDialog(o);
            else
            {
                string value = o.Source;
                ok = Ask.Show(View, o.TypeCode == "LMTXT" ? "Text:" : o.TypeCode == "LMBUT" ? "Caption:" : "Image file:", ref value, null, DialogResult.OK, DialogResult.Cancel) == DialogResult.OK;
                if (ok) o.Source = value;
            }
            if (!ok) { Restore(before); Invalidate(); Raise(ElementModified); return; }
            undo.Add(before);
            Done();
        }

        /// <summary>Opens the element's dialog from its plug-in and tells whether the user confirmed it.</summary>
        bool OpenDialog(CLMObject o)
        {
            string progId = o.TypeCode == "LMFLC" ? "LMWebCreatorAnimRes5.ComClass" : o.TypeCode == "LMSND" ? "LMWebCreatorSoundRes5.ComClass" : "LMWebCreatorCounterRes5.ComClass";
            string lang = "";
            GetAppliactionLanguage(ref lang);
            object plugin = Interaction.CreateObject(progId);
            editing = o;
            try { return Convert.ToBoolean(NewLateBinding.LateGet(plugin, null, "Execute", new object[] { o, lang }, null, null, null)); }
            finally { editing = null; }
        }

        public void DeleteClick()
        {
            var gone = Movable();
            if (gone.Count == 0) return;
            Begin();
            Objects.RemoveAll(gone.Contains);
            sel.Clear();
            Done();
            Raise(ElementSelectionChange);
        }

        public void CopyClick()
        {
            var copied = Movable();
            if (copied.Count == 0) return;
            clipboard = PageText("", copied);
            try
            {
                var data = new DataObject();
                data.SetData(ClipFormat, string.Join(", ", copied.Select(o => o.ObjectName)));
                Clipboard.SetDataObject(data);
            }
            catch (System.Runtime.InteropServices.ExternalException) { }
        }

        public void CutClick()
        {
            CopyClick();
            DeleteClick();
        }

        public void PasteClick()
        {
            if (clipboard == null) return;
            string t;
            var pasted = ReadPage(clipboard, out t);
            Begin();
            foreach (CLMObject o in pasted)
            {
                o.Kernel = this;
                if (Find(o.ObjectName) != null) o.ObjectName = UniqueName(o.Prefix);
                while (Objects.Any(p => p.x == o.x && p.y == o.y)) { o.x += 10; o.y += 10; }
                Objects.Add(o);
            }
            Done();
            Select(pasted);
        }

        public void UndoClick()
        {
            if (undo.Count == 0) return;
            Restore(undo[undo.Count - 1]);
            undo.RemoveAt(undo.Count - 1);
            Done();
            Raise(ElementSelectionChange);
        }

        public void BringToFrontClick() { Reorder(true); }
        public void SendToBackClick() { Reorder(false); }

        void Reorder(bool front)
        {
            var moved = Movable();
            if (moved.Count == 0) return;
            Begin();
            var rest = Objects.Where(o => !moved.Contains(o)).ToList();
            Objects = front ? rest.Concat(moved).ToList() : rest.Take(1).Concat(moved).Concat(rest.Skip(1)).ToList();
            Done();
        }

        /// <summary>Aligns (or, enlarging, stretches) the selected elements to the outermost edge of the selection
        /// in the direction of the arrow key, or to the page edge when one element is selected.</summary>
        void ToEdge(int vk, bool enlarge)
        {
            var list = Movable();
            if (list.Count == 0) return;
            bool one = list.Count == 1;
            int left = one ? 0 : list.Min(o => o.x), top = one ? 0 : list.Min(o => o.y);
            int right = one ? ExtentW : list.Max(o => o.x + o.w), bottom = one ? ExtentH : list.Max(o => o.y + o.h);
            Begin();
            foreach (CLMObject o in list)
            {
                if (vk == 0x25) { if (enlarge) o.w += o.x - left; o.x = left; }
                else if (vk == 0x27) { if (enlarge) o.w = right - o.x; else o.x = right - o.w; }
                else if (vk == 0x26) { if (enlarge) o.h += o.y - top; o.y = top; }
                else if (vk == 0x28) { if (enlarge) o.h = bottom - o.y; else o.y = bottom - o.h; }
            }
            Done();
        }

        public void AlignClick(int vk) { ToEdge(vk, false); }
        public void EnlargeClick(int vk) { ToEdge(vk, true); }

        public void KeyPress(int key, int shift, int alt, int ctrl)
        {
            key &= (int)Keys.KeyCode; // the modifiers come as their own arguments
            if (key == 27 && drag != null) { Restore(drag); drag = null; Invalidate(); }
            else if (key == 46 && Mode == 2) DeleteClick();
            else if (key >= 0x25 && key <= 0x28 && Mode == 2 && Movable().Count > 0)
            {
                int step = GridActive != 0 ? (key % 2 == 1 ? GridW : GridH) : 1;
                int dx = key == 0x25 ? -step : key == 0x27 ? step : 0, dy = key == 0x26 ? -step : key == 0x28 ? step : 0;
                Begin();
                foreach (CLMObject o in Movable())
                {
                    if (shift != 0) { o.w = Math.Max(1, o.w + dx); o.h = Math.Max(1, o.h + dy); }
                    else { o.x += dx; o.y += dy; }
                }
                Done();
            }
        }

        // ---- drawing and the mouse on the view the document handed over ----

        internal void SetView(Control view)
        {
            if (View != null)
            {
                View.Paint -= OnPaint;
                View.MouseDown -= OnMouseDown;
                View.MouseMove -= OnMouseMove;
                View.MouseUp -= OnMouseUp;
                View.DoubleClick -= OnDoubleClick;
            }
            View = view;
            if (view == null) return;
            view.Paint += OnPaint;
            view.MouseDown += OnMouseDown;
            view.MouseMove += OnMouseMove;
            view.MouseUp += OnMouseUp;
            view.DoubleClick += OnDoubleClick;
        }

        void OnPaint(object sender, PaintEventArgs e)
        {
            if (PageFile != "") Draw(e.Graphics, Objects, Mode == 2, sel, Mode == 2 && GridVisible != 0 ? this : null, DrawEffect != 0);
        }

        internal static void Draw(Graphics g, List<CLMObject> objects, bool edit, ICollection<CLMObject> selected, CLMKernel grid, bool effects)
        {
            g.Clear(Color.White);
            using (var font = new Font(FontFamily.GenericSansSerif, 8))
            using (var dashed = new Pen(Color.Gray) { DashStyle = System.Drawing.Drawing2D.DashStyle.Dash })
            {
                for (int i = 0; i < objects.Count; i++)
                {
                    CLMObject o = objects[i];
                    if (o.Visible == 0 && !edit) continue;
                    Image image = LoadImage(o.TypeCode == "LMIMG" ? o.Source : (o as LMHypAnimWRP5.CLMAnim)?.FirstFrame);
                    if (image != null) using (image) g.DrawImage(image, o.Bounds);
                    else if (i > 0)
                    {
                        if (effects) g.FillRectangle(Brushes.Gainsboro, o.x + 3, o.y + 3, o.w, o.h);
                        g.FillRectangle(new[] { Brushes.LightSteelBlue, Brushes.Beige, Brushes.White, Brushes.LightGreen, Brushes.Khaki, Brushes.LightPink }[o.TypeIndex], o.Bounds);
                        g.DrawString(o.TypeCode == "LMTXT" && o.Source != "" ? o.Source : o.ObjectName, font, Brushes.Black, o.Bounds);
                    }
                    if (i == 0 && grid != null && grid.GridW >= 2 && grid.GridH >= 2)
                        using (var pen = new Pen(grid.GridColor))
                        {
                            for (int x = grid.GridW; x < o.w; x += grid.GridW) g.DrawLine(pen, x, 0, x, o.h);
                            for (int y = grid.GridH; y < o.h; y += grid.GridH) g.DrawLine(pen, 0, y, o.w, y);
                        }
                    if (edit && i > 0) g.DrawRectangle(selected.Contains(o) ? Pens.Red : o.Visible == 0 ? dashed : Pens.Gray, o.Bounds);
                }
            }
        }

        CLMObject Hit(Point p) { return Objects.Skip(1).LastOrDefault(o => (o.Visible != 0 || Mode == 2) && o.Bounds.Contains(p)); }

        void OnMouseDown(object sender, MouseEventArgs e)
        {
            if (PageFile == "" || e.Button != MouseButtons.Left) return;
            CLMObject hit = Hit(e.Location);
            if (Mode != 2) { if (hit != null && AutoLink != 0) Follow(hit); return; }
            if ((Control.ModifierKeys & Keys.Control) != 0 && hit != null)
                Select(sel.Contains(hit) ? sel.Where(o => o != hit) : sel.Concat(new[] { hit }));
            else if (hit == null || !sel.Contains(hit)) Select(hit == null ? new CLMObject[0] : new[] { hit });
            if (hit != null) { drag = Snapshot(); dragAt = e.Location; }
        }

        void OnMouseMove(object sender, MouseEventArgs e)
        {
            if (idle != null) { idle.Stop(); idle.Start(); }
            if (drag == null || e.Button != MouseButtons.Left) return;
            foreach (CLMObject o in Movable()) { o.x += e.X - dragAt.X; o.y += e.Y - dragAt.Y; }
            dragAt = e.Location;
            Invalidate();
        }

        void OnMouseUp(object sender, MouseEventArgs e)
        {
            if (drag == null) return;
            string before = drag;
            drag = null;
            if (before == Snapshot()) return;
            if (GridActive != 0 && GridW >= 2 && GridH >= 2)
                foreach (CLMObject o in Movable()) { o.x = (o.x + GridW / 2) / GridW * GridW; o.y = (o.y + GridH / 2) / GridH * GridH; }
            undo.Add(before);
            Done();
        }

        void OnDoubleClick(object sender, EventArgs e) { if (Mode == 2 && sel.Count == 1) ElementsModifyClick(); }

        // ---- print ----

        /// <summary>Prints the page on the default printer, or, where this machine has none, writes it as an image beside the page.</summary>
        public void PrintClick()
        {
            if (PageFile == "") return;
            using (var bitmap = new Bitmap(Math.Max(1, ExtentW), Math.Max(1, ExtentH)))
            {
                using (Graphics g = Graphics.FromImage(bitmap)) Draw(g, Objects, false, sel, null, DrawEffect != 0);
                var printers = System.Drawing.Printing.PrinterSettings.InstalledPrinters;
                if (printers.Count == 0) { bitmap.Save(Path.ChangeExtension(Norm(PageFile), ".print.png")); return; }
                using (var doc = new System.Drawing.Printing.PrintDocument { DocumentName = Title })
                {
                    doc.PrintPage += (s, e) => e.Graphics.DrawImage(bitmap, e.MarginBounds.Location);
                    doc.Print();
                }
            }
        }
    }
}
