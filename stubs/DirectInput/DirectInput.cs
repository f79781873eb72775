// Stand-in for Managed DirectX's Microsoft.DirectX.DirectInput: one game controller, attached
// while the file named by the environment variable DIRECTINPUT_FILE exists. Each Poll reads its
// first line: three axes (0 to 65535) and three buttons (0 or 1), separated by spaces.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

namespace Microsoft.DirectX.DirectInput
{
    public enum DeviceClass { GameControl = 4 }

    public enum EnumDevicesFlags { AttachedOnly = 1 }

    public enum DeviceDataFormat { Joystick }

    public struct DeviceInstance
    {
        public Guid InstanceGuid;
        public string ProductName;
    }

    public class DeviceList : IEnumerable
    {
        private readonly List<DeviceInstance> items = new List<DeviceInstance>();
        internal DeviceList(IEnumerable<DeviceInstance> found) { items.AddRange(found); }
        public int Count { get { return items.Count; } }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public static class Manager
    {
        internal static readonly Guid JoystickGuid = new Guid("2798894A-7082-4357-98BE-DD4FE0206E81");

        internal static string FileName { get { return Environment.GetEnvironmentVariable("DIRECTINPUT_FILE") ?? ""; } }

        public static DeviceList GetDevices(DeviceClass deviceClass, EnumDevicesFlags flags)
        {
            var found = new List<DeviceInstance>();
            if (deviceClass == DeviceClass.GameControl && File.Exists(FileName))
                found.Add(new DeviceInstance { InstanceGuid = JoystickGuid, ProductName = "Stand-in Joystick" });
            return new DeviceList(found);
        }
    }

    public class JoystickState
    {
        private readonly byte[] buttons = new byte[32];
        public int X, Y, Z;
        public byte[] GetButtons() { return buttons; }

        internal JoystickState(string line)
        {
            string[] parts = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
            X = int.Parse(parts[0]);
            Y = int.Parse(parts[1]);
            Z = int.Parse(parts[2]);
            for (int i = 0; i < 3 && 3 + i < parts.Length; i++)
                buttons[i] = (byte)(parts[3 + i] == "0" ? 0 : 128);
        }
    }

    public class Device : IDisposable
    {
        private bool acquired;
        private JoystickState state = new JoystickState("32767 32767 32767");

        public Device(Guid instanceGuid)
        {
            if (instanceGuid != Manager.JoystickGuid) throw new ArgumentException("No such device.");
        }

        /// <summary>
        /// This stub ignores the format, while DirectInput uses it to set how device state is
        /// reported.
        /// </summary>
        public void SetDataFormat(DeviceDataFormat format) { }

        public void Acquire() { acquired = true; }

        public void Unacquire() { acquired = false; }

        public void Poll()
        {
            // Polling an unacquired device just returns here, while Managed DirectX throws.
            if (!acquired || !File.Exists(Manager.FileName)) return;
            foreach (string line in File.ReadAllLines(Manager.FileName))
                if (line.Trim().Length > 0) { state = new JoystickState(line); break; }
        }

        public JoystickState CurrentJoystickState { get { return state; } }

        /// <summary>
        /// This stub only clears the acquired flag, while the real Device also releases the
        /// underlying DirectInput device.
        /// </summary>
        public void Dispose() { acquired = false; }
    }
}
