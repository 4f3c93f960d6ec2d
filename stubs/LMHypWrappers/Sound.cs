// Stands in for the native engine's sound element COM wrapper (LMHypSoundWRP5): a sound file, its loop options,
// playback of WAV files on this machine, and the end-of-playback event.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using LMHypKernelWrp5;

namespace LMHypSoundWRP5
{
    public class CLMSound : CLMObject
    {
        internal static readonly string[] Extensions = { ".wav", ".mp3", ".mid", ".midi", ".ogg", ".au" };
        System.Media.SoundPlayer player;
        Timer timer;
        int loops;

        public CLMSound() : base("LMSND") { }

        public event KernelEventHandler SoundTerminate;
        public string Filename { get; set; } = "";
        public int Loop { get; set; }
        public int NLoop { get; set; } = 1;

        internal override string[] Events => new[] { "OnStart", "OnTerminate" };
        internal override Size DefaultSize() { return new Size(32, 32); }

        int Size => File.Exists(CLMKernel.Norm(Filename)) ? (int)new FileInfo(CLMKernel.Norm(Filename)).Length : 0;

        public void GetFileSize(ref int bytes) { bytes = Size; }
        public void GetDownloadTime(ref int seconds) { seconds = MediaTime.Download(Size); }

        /// <summary>Plays the file (WAV files are heard), NLoop times when Loop is set, then raises SoundTerminate.</summary>
        public void PlaySoundA()
        {
            StopSound();
            loops = Loop != 0 ? Math.Max(1, NLoop) : 1;
            player = LMHypAppWRP5.CLMAppUtil.Play(Filename, false);
            timer = new Timer { Interval = Math.Max(1, MediaTime.WavMilliseconds(Filename)) };
            timer.Tick += Tick;
            timer.Start();
        }

        void Tick(object sender, EventArgs e)
        {
            if (--loops > 0) { if (player != null) player.Play(); return; }
            StopSound();
            if (SoundTerminate != null) SoundTerminate();
        }

        public void StopSound()
        {
            if (player != null) player.Stop();
            player = null;
            if (timer != null) timer.Dispose();
            timer = null;
        }
    }
}

namespace LMHypKernelWrp5
{
    internal static class MediaTime
    {
        /// <summary>Seconds to download the bytes over a 56 kbit/s line, rounded up.</summary>
        internal static int Download(long bytes) { return (int)((bytes * 8 + 55999) / 56000); }

        /// <summary>Length of a PCM WAV file from its header (byte rate at offset 28), 0 for any other file.</summary>
        internal static int WavMilliseconds(string file)
        {
            file = CLMKernel.Norm(file);
            if (!File.Exists(file) || !file.EndsWith(".wav", StringComparison.OrdinalIgnoreCase)) return 0;
            byte[] head = new byte[44];
            long length;
            using (FileStream s = File.OpenRead(file)) { length = s.Length; if (s.Read(head, 0, 44) < 44) return 0; }
            int rate = BitConverter.ToInt32(head, 28);
            return rate > 0 ? (int)Math.Min(int.MaxValue, (length - 44) * 1000 / rate) : 0;
        }
    }
}
