// Stands in for the native engine's application COM wrapper (LMHypAppWRP5): documents, projects, preferences,
// libraries, publishing, the licence and the application utilities. Plain: files and registry values of its own.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows.Forms;
using LMHypKernelWrp5;
using Microsoft.Win32;

namespace LMHypAppWRP5
{
    public class ILMProject { }
    public class ILMPlayer { }
    public class ILMMetaTag { }

    public class CLMPlayer : ILMPlayer
    {
        public int w { get; set; } = 640;
        public int h { get; set; } = 480;
        public int InactiveDelayTime { get; set; }
        public string CaptionTitle { get; set; } = "";
    }

    public class CLMMetaTag : ILMMetaTag
    {
        public string Description { get; set; } = "";
        public string Keywords { get; set; } = "";
    }

    /// <summary>A project file (.xsc): "LMXSC 1" then Key=Value lines; the first page is kept relative to the project folder.</summary>
    public class CLMProject : ILMProject
    {
        readonly CLMPlayer player = new CLMPlayer();
        readonly CLMMetaTag metatag = new CLMMetaTag();
        static readonly List<System.Media.SoundPlayer> playing = new List<System.Media.SoundPlayer>();
        System.Media.SoundPlayer sound;

        public string filename { get; set; } = "";
        public string FirstPageFilename { get; set; } = "";
        public string SoundFilename { get; set; } = "";
        public int LoopSound { get; set; }

        string Dir => Path.GetDirectoryName(Path.GetFullPath(CLMKernel.Norm(filename)));

        public void LoadFile(string name)
        {
            filename = name;
            FirstPageFilename = "";
            string file = CLMKernel.Norm(name);
            if (!File.Exists(file)) return;
            string[] lines = File.ReadAllLines(file);
            if (lines.Length == 0 || lines[0] != "LMXSC 1") return;
            foreach (string line in lines.Skip(1))
            {
                int eq = line.IndexOf('=');
                if (eq < 0) continue;
                string k = line.Substring(0, eq), v = line.Substring(eq + 1);
                switch (k)
                {
                    case "FirstPage": FirstPageFilename = v == "" ? "" : Path.Combine(Dir, v); break;
                    case "Sound": SoundFilename = v; break;
                    case "LoopSound": LoopSound = int.Parse(v); break;
                    case "Width": player.w = int.Parse(v); break;
                    case "Height": player.h = int.Parse(v); break;
                    case "InactiveDelayTime": player.InactiveDelayTime = int.Parse(v); break;
                    case "Caption": player.CaptionTitle = v; break;
                    case "Description": metatag.Description = v; break;
                    case "Keywords": metatag.Keywords = v; break;
                }
            }
        }

        public void GetPlayer(ref CLMPlayer player) { player = this.player; }
        public void GetMetatag(ref CLMMetaTag metatag) { metatag = this.metatag; }

        public void Save()
        {
            string first = FirstPageFilename;
            if (first != "" && Path.GetFullPath(CLMKernel.Norm(first)).StartsWith(Dir + Path.DirectorySeparatorChar))
                first = Path.GetFullPath(CLMKernel.Norm(first)).Substring(Dir.Length + 1);
            File.WriteAllLines(CLMKernel.Norm(filename), new[] { "LMXSC 1", "FirstPage=" + first, "Sound=" + SoundFilename, "LoopSound=" + LoopSound,
                "Width=" + player.w, "Height=" + player.h, "InactiveDelayTime=" + player.InactiveDelayTime, "Caption=" + Line(player.CaptionTitle),
                "Description=" + Line(metatag.Description), "Keywords=" + Line(metatag.Keywords) });
        }

        static string Line(string s) { return (s ?? "").Replace("\r", " ").Replace("\n", " "); }

        /// <summary>Asks where the new project goes, then writes it with an empty first page; 0 when the user cancels.</summary>
        public int Create(int flag)
        {
            string dir = "";
            new CLMKernel().GetOpenFileInitialDirectory("Path_Projects", ref dir);
            int n = 1;
            while (Directory.Exists(Path.Combine(CLMKernel.Norm(dir), "Project" + n))) n++;
            string file = Path.Combine(CLMKernel.Norm(dir), "Project" + n, "Project" + n + ".xsc");
            if (Ask.Show(null, "File of the new project:", ref file, null, DialogResult.OK, DialogResult.Cancel) != DialogResult.OK || file.Trim() == "") return 0;
            filename = Path.GetFullPath(Path.ChangeExtension(CLMKernel.Norm(file.Trim()), ".xsc"));
            Directory.CreateDirectory(Dir);
            FirstPageFilename = Path.Combine(Dir, "page1.pag");
            player.CaptionTitle = Path.GetFileNameWithoutExtension(filename);
            File.WriteAllText(FirstPageFilename, CLMKernel.PageText("Page 1", new[] { CLMKernel.Background(player.w, player.h) }));
            Save();
            return 1;
        }

        /// <summary>The project file of the folder holding the page, or of a folder above it.</summary>
        internal static string Find(string page)
        {
            for (string d = Path.GetDirectoryName(Path.GetFullPath(CLMKernel.Norm(page))); d != null; d = Path.GetDirectoryName(d))
            {
                string f = Directory.GetFiles(d, "*.xsc").FirstOrDefault();
                if (f != null) return f;
            }
            return null;
        }

        public void PlayBackgroundSound()
        {
            StopBackgroundSound();
            sound = CLMAppUtil.Play(SoundFilename, LoopSound != 0);
            if (sound != null) playing.Add(sound);
        }

        public void StopBackgroundSound()
        {
            if (sound == null) return;
            sound.Stop();
            playing.Remove(sound);
            sound = null;
        }

        internal static void StopAll()
        {
            foreach (var s in playing) s.Stop();
            playing.Clear();
        }

        public void Dispose() { StopBackgroundSound(); }
    }

    /// <summary>A document: the view (the window whose handle it is given) and its kernel.</summary>
    public class CLMDocument
    {
        CLMKernel kernel = new CLMKernel();

        public void Initialise(object hwnd, string regBase, string environment, string cdrom, string exe, string appName, string comName, string wrpName, string helpFile, int flag)
        {
            kernel.RegKey = regBase + environment;
            kernel.ExeDir = Path.GetDirectoryName(exe);
            kernel.HelpFile = helpFile ?? "";
            Registry.CurrentUser.CreateSubKey(kernel.RegKey).Close();
            kernel.SetView(hwnd is IntPtr ? Control.FromHandle((IntPtr)hwnd) : hwnd as Control);
        }

        public void GetKernel(ref CLMKernel kernel) { kernel = this.kernel; }
        public void SetMode(int mode) { kernel.SetMode(mode); }
        public void SetExtent(int x, int y, int w, int h) { kernel.SetExtent(w, h); }
        public void LoadFile(string page) { kernel.Load(page, true); }

        /// <summary>Inserts what another program put on the clipboard (an image or a text); 0 leaves the paste to the kernel.</summary>
        public int PasteFromWinFormat()
        {
            IDataObject data = Clipboard.GetDataObject();
            if (data == null || data.GetDataPresent(CLMKernel.ClipFormat) || kernel.PageFile == "") return 0;
            CLMObject o;
            if (Clipboard.ContainsImage())
            {
                string dir = Path.GetDirectoryName(CLMKernel.Norm(kernel.PageFile)), file;
                int n = 1;
                while (File.Exists(file = Path.Combine(dir, "image" + n + ".png"))) n++;
                using (Image image = Clipboard.GetImage()) image.Save(file);
                o = kernel.NewElement("LMIMG", file);
            }
            else if (Clipboard.ContainsText()) o = kernel.NewElement("LMTXT", Clipboard.GetText());
            else return 0;
            kernel.Insert(o, false);
            return 1;
        }

        public void Dispose() { kernel.DeactivateEvent(); }
    }

    public class CLMAppUtil
    {
        string exeDir = "";

        public void Init(string exePath) { exeDir = Path.GetDirectoryName(exePath); }

        internal static System.Media.SoundPlayer Play(string file, bool loop)
        {
            if (string.IsNullOrEmpty(file) || !File.Exists(CLMKernel.Norm(file)) || !file.EndsWith(".wav", StringComparison.OrdinalIgnoreCase)) return null;
            var p = new System.Media.SoundPlayer(CLMKernel.Norm(file));
            try { if (loop) p.PlayLooping(); else p.Play(); }
            catch (InvalidOperationException) { return null; }
            return p;
        }

        /// <summary>Asks for the new project file and copies the project's folder there; newFile gets its path.</summary>
        public bool SaveProjectAs(CLMKernel kernel, string oldFile, ref string newFile, string logName)
        {
            string from = Path.GetDirectoryName(Path.GetFullPath(CLMKernel.Norm(oldFile)));
            string file = Path.Combine(from + " copy", Path.GetFileName(CLMKernel.Norm(oldFile)));
            if (Ask.Show(kernel.View, "Save the project as:", ref file, null, DialogResult.OK, DialogResult.Cancel) != DialogResult.OK || file.Trim() == "") return false;
            file = Path.GetFullPath(Path.ChangeExtension(CLMKernel.Norm(file.Trim()), ".xsc"));
            string to = Path.GetDirectoryName(file);
            if (to.StartsWith(from + Path.DirectorySeparatorChar)) return false;
            var log = new StringBuilder();
            foreach (string f in Directory.GetFiles(from, "*", SearchOption.AllDirectories))
            {
                string target = Path.Combine(to, f.Substring(from.Length + 1));
                if (f.EndsWith(".xsc", StringComparison.OrdinalIgnoreCase)) { if (f != Path.GetFullPath(CLMKernel.Norm(oldFile))) continue; target = file; }
                if (target == f) continue;
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                File.Copy(f, target, true);
                log.AppendLine(f + " -> " + target);
            }
            if (!string.IsNullOrEmpty(logName)) File.AppendAllText(Path.Combine(to, logName), log.ToString());
            newFile = file;
            return true;
        }

        /// <summary>Writes the project's pages as HTML in a folder of its own and starts the browser on the current page.</summary>
        public void ViewInBrowser(CLMKernel kernel, string browserExe)
        {
            if (kernel.PageFile == "") return;
            string project = CLMProject.Find(kernel.PageFile) ?? kernel.PageFile;
            string to = Path.Combine(Path.GetTempPath(), "LMWebCreatorView", Path.GetFileNameWithoutExtension(project));
            Export(Path.GetDirectoryName(Path.GetFullPath(CLMKernel.Norm(project))), to, new StringBuilder());
            string page = Path.Combine(to, Path.ChangeExtension(Path.GetFileName(kernel.PageFile), ".html"));
            if (string.IsNullOrEmpty(browserExe)) CLMKernel.Start(page, "");
            else CLMKernel.Start(browserExe, "\"" + page + "\"");
        }

        /// <summary>Writes every page under the folder as an HTML file in the target folder, with the media files the pages use.</summary>
        internal static void Export(string from, string to, StringBuilder log)
        {
            Directory.CreateDirectory(to);
            foreach (string page in Directory.GetFiles(from, "*.pag", SearchOption.AllDirectories))
            {
                string title, html = Path.Combine(to, Path.ChangeExtension(page.Substring(from.Length + 1), ".html"));
                List<CLMObject> objects = CLMKernel.ReadPageFile(page, out title);
                var sb = new StringBuilder("<!DOCTYPE html>\n<html><head><meta charset=\"utf-8\"><title>").Append(WebUtility.HtmlEncode(title)).Append("</title></head>\n<body>\n");
                foreach (CLMObject o in objects.Skip(1).Where(o => o.Visible != 0))
                {
                    string media = Media(o, to, log), link = o.Link.EndsWith(".pag", StringComparison.OrdinalIgnoreCase) ? Path.ChangeExtension(Relative(page, o.Link), ".html") : o.Link;
                    string tag = o.TypeCode == "LMBUT" ? "<button>" + WebUtility.HtmlEncode(o.Source != "" ? o.Source : o.ObjectName) + "</button>"
                        : o.TypeCode == "LMTXT" ? WebUtility.HtmlEncode(o.Source)
                        : o.TypeCode == "LMSND" ? "<audio src=\"" + media + "\" autoplay></audio>"
                        : o.TypeCode == "LMCOUN" ? "<span class=\"counter\">0</span>" : "<img src=\"" + media + "\" width=\"" + o.w + "\" height=\"" + o.h + "\">";
                    if (link != "") tag = "<a href=\"" + WebUtility.HtmlEncode(link) + "\">" + tag + "</a>";
                    sb.AppendFormat("<div id=\"{0}\" style=\"position:absolute;left:{1}px;top:{2}px;width:{3}px;height:{4}px\">{5}</div>\n", WebUtility.HtmlEncode(o.ObjectName), o.x, o.y, o.w, o.h, tag);
                }
                Directory.CreateDirectory(Path.GetDirectoryName(html));
                File.WriteAllText(html, sb.Append("</body></html>\n").ToString());
                log.AppendLine(html);
            }
        }

        /// <summary>A link target as a path from the page's folder (targets are kept relative or full).</summary>
        static string Relative(string page, string target)
        {
            string dir = Path.GetDirectoryName(page) + Path.DirectorySeparatorChar, full = CLMKernel.Norm(target);
            return !Path.IsPathRooted(full) ? full : full.StartsWith(dir) ? full.Substring(dir.Length) : Path.GetFileName(full);
        }

        static string Media(CLMObject o, string to, StringBuilder log)
        {
            string file = o.TypeCode == "LMIMG" ? o.Source : o is LMHypAnimWRP5.CLMAnim ? ((LMHypAnimWRP5.CLMAnim)o).FirstFrame ?? ((LMHypAnimWRP5.CLMAnim)o).Filename
                : o is LMHypSoundWRP5.CLMSound ? ((LMHypSoundWRP5.CLMSound)o).Filename : "";
            if (string.IsNullOrEmpty(file) || !File.Exists(CLMKernel.Norm(file))) return "";
            string name = Path.GetFileName(CLMKernel.Norm(file));
            File.Copy(CLMKernel.Norm(file), Path.Combine(to, name), true);
            log.AppendLine(Path.Combine(to, name));
            return name;
        }

        /// <summary>Inserts a dropped file into the current page as the element its kind calls for.</summary>
        public void DropFile(CLMKernel kernel, string file)
        {
            string ext = Path.GetExtension(CLMKernel.Norm(file)).ToLowerInvariant();
            CLMObject o;
            if (new[] { ".png", ".jpg", ".jpeg", ".gif", ".bmp" }.Contains(ext)) o = kernel.NewElement("LMIMG", file);
            else if (LMHypSoundWRP5.CLMSound.Extensions.Contains(ext)) { o = kernel.NewElement("LMSND", ""); ((LMHypSoundWRP5.CLMSound)o).Filename = file; }
            else if (LMHypAnimWRP5.CLMAnim.Extensions.Contains(ext)) { o = kernel.NewElement("LMFLC", ""); ((LMHypAnimWRP5.CLMAnim)o).Filename = file; }
            else if (ext == ".txt") o = kernel.NewElement("LMTXT", File.ReadAllText(CLMKernel.Norm(file)));
            else return;
            kernel.Insert(o, false);
        }

        /// <summary>Draws the page file into a small image file (kept until the page changes) and returns its path.</summary>
        public string GeneratePageThumbnail(object hwnd, string page)
        {
            string file = CLMKernel.Norm(page);
            if (!File.Exists(file)) return "";
            string dir = Path.Combine(Path.GetTempPath(), "LMWebCreatorThumbnails");
            string thumb = Path.Combine(dir, ((uint)Path.GetFullPath(file).GetHashCode()).ToString("x8") + "-" + Path.GetFileNameWithoutExtension(file) + ".png");
            if (File.Exists(thumb) && File.GetLastWriteTimeUtc(thumb) >= File.GetLastWriteTimeUtc(file)) return thumb;
            Directory.CreateDirectory(dir);
            string title;
            List<CLMObject> objects = CLMKernel.ReadPageFile(file, out title);
            int w = objects.Count > 0 ? Math.Max(1, objects[0].w) : 640, h = objects.Count > 0 ? Math.Max(1, objects[0].h) : 480;
            float scale = Math.Min(96f / w, 96f / h);
            using (var bitmap = new Bitmap(Math.Max(1, (int)(w * scale)), Math.Max(1, (int)(h * scale))))
            {
                using (Graphics g = Graphics.FromImage(bitmap))
                {
                    g.ScaleTransform(scale, scale);
                    CLMKernel.Draw(g, objects, false, new CLMObject[0], null, false);
                }
                bitmap.Save(thumb, System.Drawing.Imaging.ImageFormat.Png);
            }
            return thumb;
        }

        public void StopHookingBackground() { CLMProject.StopAll(); }
        public void Dispose() { CLMProject.StopAll(); }
    }

    /// <summary>Preferences, kept as values of the registry key the program passes (HKEY_CURRENT_USER\regBase).</summary>
    public class CLMPreference
    {
        string key;
        int gridVisible, gridActive, historyActive = -1;
        readonly List<string> history = new List<string>();
        int[] bound = { 0, 0, 0, 800, 600 };

        public int HistoryActive { get { return historyActive; } set { historyActive = value != 0 ? -1 : 0; } }
        public int HistoryElement { get; set; } = 4;
        public int AutoSave { get; set; }
        public int GridVisible { get { return gridVisible; } set { gridVisible = value != 0 ? 1 : 0; } }
        public int GridActive { get { return gridActive; } set { gridActive = value != 0 ? 1 : 0; } }
        public int GridW { get; set; } = 10;
        public int GridH { get; set; } = 10;
        public int GridColorR { get; set; } = 192;
        public int GridColorG { get; set; } = 192;
        public int GridColorB { get; set; } = 192;
        public int Compression { get; set; } = 50;
        public string InternetExplorer { get; set; } = "";
        public string Netscape { get; set; } = "";
        public string Netscape6andMore { get; set; } = "";

        static readonly string[] Ints = { "HistoryActive", "HistoryElement", "AutoSave", "GridVisible", "GridActive", "GridW", "GridH", "GridColorR", "GridColorG", "GridColorB", "Compression" };
        static readonly string[] Strings = { "InternetExplorer", "Netscape", "Netscape6andMore" };

        public void Load(string regBase)
        {
            key = regBase;
            using (RegistryKey k = Registry.CurrentUser.CreateSubKey(key))
            {
                foreach (string n in Ints.Concat(Strings))
                {
                    object v = k.GetValue(n);
                    if (v != null) GetType().GetProperty(n).SetValue(this, Ints.Contains(n) ? (object)Convert.ToInt32(v) : v.ToString(), null);
                }
                history.Clear();
                for (int i = 0; k.GetValue("History" + i) != null; i++) history.Add(k.GetValue("History" + i).ToString());
                string b = k.GetValue("Bound") as string;
                if (b != null) bound = b.Split(',').Select(int.Parse).ToArray();
            }
        }

        public void Save()
        {
            if (key == null) return;
            using (RegistryKey k = Registry.CurrentUser.CreateSubKey(key))
            {
                foreach (string n in Ints) k.SetValue(n, GetType().GetProperty(n).GetValue(this, null), RegistryValueKind.DWord);
                foreach (string n in Strings) k.SetValue(n, GetType().GetProperty(n).GetValue(this, null) ?? "");
                for (int i = 0; k.GetValue("History" + i) != null; i++) k.DeleteValue("History" + i);
                for (int i = 0; i < history.Count; i++) k.SetValue("History" + i, history[i]);
                k.SetValue("Bound", string.Join(",", bound));
            }
        }

        public void Dispose() { }

        public void GetApplicationBound(ref int max, ref int left, ref int top, ref int width, ref int height)
        {
            max = bound[0]; left = bound[1]; top = bound[2]; width = bound[3]; height = bound[4];
        }

        public void SetApplicationBound(int max, int left, int top, int width, int height) { bound = new[] { max, left, top, width, height }; }

        public void SetKenelPreference(ref object kernel)
        {
            var k = kernel as CLMKernel;
            if (k == null) return;
            k.AutoSave = AutoSave;
            k.GridVisible = GridVisible;
            k.GridActive = GridActive;
            k.GridW = GridW;
            k.GridH = GridH;
            k.GridColor = Color.FromArgb(GridColorR & 255, GridColorG & 255, GridColorB & 255);
            k.Compression = Compression;
            k.Refresh();
        }

        public int GetNbHistoryFiles() { return history.Count; }
        public int GetHistoryLimit() { return HistoryElement; }
        public string GetHistoryFile(int index) { return history[index]; }

        /// <summary>The file name shortened for a menu: its first folder, "...", and the last folder and name.</summary>
        public string GetHistoryFileTruncate(int index)
        {
            string f = history[index];
            string[] parts = f.Split('\\', '/');
            return parts.Length <= 4 || f.Length <= 40 ? f : parts[0] + f[parts[0].Length] + parts[1] + f[parts[0].Length] + "..." + f[parts[0].Length] + parts[parts.Length - 2] + f[parts[0].Length] + parts[parts.Length - 1];
        }

        public void SetHistoryFile(string file)
        {
            history.RemoveAll(f => string.Equals(f, file, StringComparison.OrdinalIgnoreCase));
            history.Insert(0, file);
            if (history.Count > 16) history.RemoveRange(16, history.Count - 16);
        }
    }

    /// <summary>The libraries: folders of template media, kept in the registry under regBase\Librairies.</summary>
    public class CLMLibrairies
    {
        string key;
        List<string> folders = new List<string>();

        public void LoadLibrairies(string exe, string regBase)
        {
            key = regBase.TrimEnd('\\') + "\\Librairies";
            using (RegistryKey k = Registry.CurrentUser.CreateSubKey(key))
                folders = ((k.GetValue("Folders") as string[]) ?? new[] { Path.Combine(Path.GetDirectoryName(exe), "Librairies") }).ToList();
        }

        /// <summary>Lets the user edit the folder list (separated by ';'); 1 when it changed.</summary>
        public int Edit(CLMKernel kernel)
        {
            string value = string.Join(";", folders);
            if (Ask.Show(kernel == null ? null : kernel.View, "Library folders (separated by ';'):", ref value, null, DialogResult.OK, DialogResult.Cancel) != DialogResult.OK) return 0;
            var edited = value.Split(';').Select(f => f.Trim()).Where(f => f != "").ToList();
            if (edited.SequenceEqual(folders)) return 0;
            folders = edited;
            using (RegistryKey k = Registry.CurrentUser.CreateSubKey(key)) k.SetValue("Folders", folders.ToArray(), RegistryValueKind.MultiString);
            return 1;
        }

        public void InitLibrairiesToKernel(CLMPreference pref, CLMKernel kernel) { if (kernel != null) kernel.Libraries = folders.ToList(); }
        public void UpdateLibrairiesToKernel(CLMPreference pref, CLMKernel kernel) { InitLibrairiesToKernel(pref, kernel); }
        public void FreeLibrairiesToKernel(CLMPreference pref, CLMKernel kernel) { if (kernel != null) kernel.Libraries = new List<string>(); }
        public void Dispose() { }
    }

    /// <summary>Publishing into a folder of this machine: the pages as HTML, a copy of the project, or both.</summary>
    public class CLMDiffusion
    {
        static readonly string[] Labels = { "HTML pages", "Copy of the project", "HTML pages and copy of the project" };

        public void Load(CLMKernel kernel) { }

        public void GetItem(int index, ref string label, ref int id)
        {
            label = Labels[index];
            id = index + 1;
        }

        public void Execute(CLMKernel kernel, string projectFile, string logName, int id)
        {
            string from = Path.GetDirectoryName(Path.GetFullPath(CLMKernel.Norm(projectFile)));
            string to = from + " publish";
            if (Ask.Show(kernel.View, "Publish " + Labels[id - 1] + " into the folder:", ref to, null, DialogResult.OK, DialogResult.Cancel) != DialogResult.OK || to.Trim() == "") return;
            to = Path.GetFullPath(CLMKernel.Norm(to.Trim()));
            var log = new StringBuilder();
            if ((id & 1) != 0) CLMAppUtil.Export(from, to, log);
            if ((id & 2) != 0)
            {
                string copy = (id & 1) != 0 ? Path.Combine(to, "project") : to;
                foreach (string f in Directory.GetFiles(from, "*", SearchOption.AllDirectories))
                {
                    string target = Path.Combine(copy, f.Substring(from.Length + 1));
                    Directory.CreateDirectory(Path.GetDirectoryName(target));
                    File.Copy(f, target, true);
                    log.AppendLine(target);
                }
            }
            File.WriteAllText(Path.Combine(to, string.IsNullOrEmpty(logName) ? "publish.log" : logName), log.ToString());
        }

        public void Dispose() { }
    }

    /// <summary>The licence: unpaid (a limited demo); no serial key is made or accepted. With a time bomb it
    /// expires that many days after the first start, which is recorded in the registry.</summary>
    public class CLMLicence
    {
        int days;
        DateTime first = DateTime.Now;

        public void SetTimeBoumb(int days) { this.days = days; }

        public void Initialise(string exe, string appName, string serial, string guid)
        {
            using (RegistryKey k = Registry.CurrentUser.CreateSubKey("Software\\" + appName + "\\Licence\\" + guid))
            {
                string v = k.GetValue("FirstStart") as string;
                if (v == null) k.SetValue("FirstStart", v = first.ToString("o", CultureInfo.InvariantCulture));
                first = DateTime.Parse(v, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
            }
        }

        public int isExpired() { return days > 0 && DateTime.Now > first.AddDays(days) ? 1 : 0; }
        public int IsLimited { get { return 1; } }
        public int isdemo() { return 1; }
        public void Dispose() { }
    }
}
