// Stand-in for the Windows Media Player ActiveX control (AxWMPLib): no sound; while it plays,
// its position runs with a clock from the moment play was called.
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;

namespace AxWMPLib
{
    public class AxWindowsMediaPlayer : Control, ISupportInitialize
    {
        private readonly PlayerControls controls = new PlayerControls();

        public AxHost.State OcxState { get; set; }

        public string URL { get; set; }

        public PlayerControls Ctlcontrols { get { return controls; } }

        public void BeginInit() { }

        public void EndInit() { }
    }

    public class PlayerControls
    {
        private readonly Stopwatch clock = new Stopwatch();

        public double currentPosition { get { return clock.Elapsed.TotalSeconds; } }

        public void play() { clock.Start(); }

        public void stop() { clock.Reset(); }
    }
}
