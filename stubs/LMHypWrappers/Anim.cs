// Stands in for the native engine's animation element COM wrapper (LMHypAnimWRP5): a video file or an image
// series, its options, a preview drawn in the window it is given, and the end-of-playback event.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using LMHypKernelWrp5;

namespace LMHypAnimWRP5
{
    public class CLMAnim : CLMObject
    {
        internal static readonly string[] Extensions = { ".avi", ".mov", ".flc", ".fli", ".mpg", ".mpeg", ".mp4", ".gif" };
        static readonly string[] Images = { ".gif", ".png", ".jpg", ".jpeg", ".bmp" };
        Control preview;
        List<Image> frames = new List<Image>();
        int frame, loops;
        Timer timer;

        public CLMAnim() : base("LMFLC") { }

        public event KernelEventHandler VideoTerminate;
        public string Filename { get; set; } = "";
        public bool isIAnim { get; set; }
        public bool isQuicktimeAvailable { get { return false; } }
        public bool isUsingQuicktime { get; set; }
        public bool ControlBar { get; set; } = true;
        public bool AutoStart { get; set; } = true;
        public bool Loop { get; set; }
        public double FramesBySec { get; set; } = 1;
        public int nLoop { get; set; } = 1;

        internal override string[] Events => new[] { "OnClick", "OnMouseOver", "OnMouseOut", "OnTerminate" };

        string[] Files => isIAnim ? Source.Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries) : new[] { Filename };

        /// <summary>The image that shows the animation on a page, when it has one.</summary>
        internal string FirstFrame => Files.FirstOrDefault(f => Images.Contains(Path.GetExtension(f ?? "").ToLowerInvariant()));

        internal override Size DefaultSize() { return ImageSize(FirstFrame) ?? new Size(160, 120); }

        public void GetListAnimFilenames(ref string[] files) { files = Source.Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries); }
        public void SetListAnimFilenames(string[] files) { Source = string.Join("|", files ?? new string[0]); }

        public void ChooseFromTemplate(ref byte status)
        {
            string chosen = Kernel == null ? null : Kernel.ChooseFromLibraries(Owner, "Choose an animation from the libraries:", Extensions);
            status = (byte)(chosen == null ? 0 : 1);
            if (chosen == null) return;
            Filename = chosen;
            isIAnim = false;
        }

        public void GetTimeAndSizeInfo(ref int size, ref int sizeCompressed, ref int seconds)
        {
            size = (int)Files.Where(f => File.Exists(CLMKernel.Norm(f))).Sum(f => new FileInfo(CLMKernel.Norm(f)).Length);
            int compression = Kernel == null ? 0 : Math.Max(0, Math.Min(100, Kernel.Compression));
            sizeCompressed = size * (100 - compression) / 100;
            seconds = MediaTime.Download(sizeCompressed);
        }

        public void CreatePreviewWindow(object hwnd)
        {
            DestroyPreviewWindow();
            preview = hwnd is IntPtr ? Control.FromHandle((IntPtr)hwnd) : hwnd as Control;
            if (preview != null) preview.Paint += PaintPreview;
        }

        public void DestroyPreviewWindow()
        {
            StopAnim();
            if (preview != null) preview.Paint -= PaintPreview;
            preview = null;
            foreach (Image i in frames) i.Dispose();
            frames.Clear();
        }

        public void LoadPreviewFiles()
        {
            foreach (Image i in frames) i.Dispose();
            frames = Files.Select(CLMKernel.LoadImage).Where(i => i != null).ToList();
            frame = 0;
            if (preview != null) preview.Invalidate();
        }

        void PaintPreview(object sender, PaintEventArgs e)
        {
            Rectangle r = preview.ClientRectangle;
            if (frame < frames.Count)
            {
                Image i = frames[frame];
                float s = Math.Min(1f, Math.Min((float)r.Width / i.Width, (float)r.Height / i.Height));
                e.Graphics.DrawImage(i, 0, 0, i.Width * s, i.Height * s);
            }
            else e.Graphics.DrawString(Path.GetFileName(CLMKernel.Norm(Filename)), preview.Font, Brushes.Black, r);
        }

        /// <summary>Shows the frames one after the other (FramesBySec a second), Loop times nLoop, then raises VideoTerminate.</summary>
        public void PlayAnim()
        {
            StopAnim();
            frame = 0;
            loops = Loop ? Math.Max(1, nLoop) : 1;
            timer = new Timer { Interval = FramesBySec > 0 ? Math.Max(1, (int)(1000 / FramesBySec)) : 1000 };
            timer.Tick += Tick;
            timer.Start();
        }

        void Tick(object sender, EventArgs e)
        {
            if (++frame >= Math.Max(1, frames.Count) && --loops > 0) frame = 0;
            if (preview != null) preview.Invalidate();
            if (loops > 0) return;
            StopAnim();
            frame = 0;
            if (VideoTerminate != null) VideoTerminate();
        }

        public void StopAnim()
        {
            if (timer == null) return;
            timer.Dispose();
            timer = null;
        }
    }
}
