// Stand-in for the QuataDor COM camera server and its one camera, for CreateObject by ProgId.
// The camera is attached while the environment variable QUATADOR_POSES names a file. Each frame
// takes the file's last line: "yaw pitch roll x y z" (degrees and millimetres), or "lost" when
// the clip is not seen. DrawFrame draws the clip's three dots into the window it is given.
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using QuataDor;

namespace QuataDorCamera
{
    [ProgId("QuataDor.NPCameraCollection")]
    public class CameraCollection : NPCameraCollection
    {
        private readonly ArrayList cameras = new ArrayList();

        public void Enum()
        {
            cameras.Clear();
            string file = Environment.GetEnvironmentVariable("QUATADOR_POSES");
            if (!string.IsNullOrEmpty(file)) cameras.Add(new Camera(file));
        }

        public IEnumerator GetEnumerator() { return cameras.GetEnumerator(); }
    }

    public class Camera : NPCamera
    {
        private const int SendEmptyFrames = 41; // modVarsFunc.NP_OPTION.SEND_EMPTY_FRAMES
        private readonly string file;
        private bool open, running, sendEmpty;

        public Camera(string file) { this.file = file; }

        public void Open() { open = true; }
        public void Close() { open = running = false; }
        public void Start() { running = open; }
        public void Stop() { running = false; }
        public void SetLED(int lLED, bool fOn) { }

        public void SetOption(int lOption, object Val)
        {
            if (lOption == SendEmptyFrames) sendEmpty = Convert.ToBoolean(Val);
        }

        /// <summary>A frame of the pose now in the file; none while stopped, or while the clip
        /// is not seen unless empty frames were asked for.</summary>
        public NPCameraFrame GetFrame(int lTimeout)
        {
            if (!running) return null;
            string line = "lost";
            try { line = File.ReadLines(file).LastOrDefault(l => l.Trim().Length > 0) ?? "lost"; }
            catch (IOException) { }
            Frame frame = Frame.Parse(line);
            return frame.Seen || sendEmpty ? frame : null;
        }

        public void DrawFrame(NPCameraFrame pFrame, int hwnd)
        {
            Control view = Control.FromHandle(new IntPtr(hwnd));
            Frame frame = (Frame)pFrame;
            if (view == null) return;
            using (Graphics g = view.CreateGraphics())
            {
                g.Clear(Color.Black);
                if (!frame.Seen) return;
                // The clip's dots: one above two, turned by roll, shifted by x and y.
                float cx = view.Width / 2f + (float)frame.Pose[3], cy = view.Height / 2f - (float)frame.Pose[4];
                double roll = frame.Pose[2] * Math.PI / 180;
                foreach (var dot in new[] { new PointF(0, -20), new PointF(-15, 15), new PointF(15, 15) })
                {
                    float x = (float)(dot.X * Math.Cos(roll) - dot.Y * Math.Sin(roll)), y = (float)(dot.X * Math.Sin(roll) + dot.Y * Math.Cos(roll));
                    g.FillEllipse(Brushes.White, cx + x - 3, cy + y - 3, 6, 6);
                }
            }
        }
    }

    public class Frame : NPCameraFrame
    {
        public bool Seen;
        public double[] Pose = new double[6];

        public static Frame Parse(string line)
        {
            var frame = new Frame();
            string[] parts = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
            double value;
            frame.Seen = parts.Length == 6 && parts.All(p => double.TryParse(p, NumberStyles.Float, CultureInfo.InvariantCulture, out value));
            if (frame.Seen) frame.Pose = parts.Select(p => double.Parse(p, CultureInfo.InvariantCulture)).ToArray();
            return frame;
        }

        public void Free() { }
    }

    [ProgId("QuataDor.NPVector2")]
    public class Vector : INPVector2
    {
        private Frame last = new Frame();

        public void Update(NPCamera pCamera, NPCameraFrame pFrame) { last = (Frame)pFrame; }
        public void Reset() { last = new Frame(); }

        public object Yaw { get { return last.Pose[0]; } }
        public object Pitch { get { return last.Pose[1]; } }
        public object Roll { get { return last.Pose[2]; } }
        public object X { get { return last.Pose[3]; } }
        public object Y { get { return last.Pose[4]; } }
        public object Z { get { return last.Pose[5]; } }
        public object Tracking { get { return last.Seen; } }

        public object dist01 { get; set; }
        public object dist02 { get; set; }
        public object dist12 { get; set; }
        public object distol { get; set; }

        public NPPoint GetPoint(int nPoint) { throw new NotSupportedException(); }
    }
}
