// Stand-in for FTDI's managed driver FTD2XX_NET, with an ENTTEC DMX interface behind it.
// The one device is there while the environment variable FTD2XX_FILE names a file; every
// Write replaces that file's text with the bytes written, as decimal numbers on one line.
using System;
using System.IO;
using System.Linq;

namespace FTD2XX_NET
{
    public class FTDI
    {
        public enum FT_STATUS { FT_OK, FT_INVALID_HANDLE, FT_DEVICE_NOT_FOUND, FT_DEVICE_NOT_OPENED, FT_IO_ERROR }

        public class FT_DATA_BITS { public const byte FT_BITS_8 = 8; }
        public class FT_STOP_BITS { public const byte FT_STOP_BITS_2 = 2; }
        public class FT_PARITY { public const byte FT_PARITY_NONE = 0; }

        private string file;

        public bool IsOpen { get { return file != null; } }

        public FT_STATUS OpenByIndex(uint index)
        {
            string name = Environment.GetEnvironmentVariable("FTD2XX_FILE");
            if (string.IsNullOrEmpty(name) || index != 0) return FT_STATUS.FT_DEVICE_NOT_FOUND;
            file = name;
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS SetBaudRate(uint baudRate) { return Status(); }

        public FT_STATUS SetDataCharacteristics(byte dataBits, byte stopBits, byte parity) { return Status(); }

        public FT_STATUS SetBreak(bool enable) { return Status(); }

        public FT_STATUS Write(byte[] data, int numBytesToWrite, ref uint numBytesWritten)
        {
            if (file == null) return FT_STATUS.FT_DEVICE_NOT_OPENED;
            // Written beside it and renamed, so a reader never sees half of it.
            File.WriteAllText(file + ".new", string.Join(" ", data.Take(numBytesToWrite)) + "\n");
            if (File.Exists(file)) File.Replace(file + ".new", file, null); else File.Move(file + ".new", file);
            numBytesWritten = (uint)numBytesToWrite;
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS Close()
        {
            FT_STATUS status = Status();
            file = null;
            return status;
        }

        private FT_STATUS Status()
        {
            return file == null ? FT_STATUS.FT_DEVICE_NOT_OPENED : FT_STATUS.FT_OK;
        }
    }
}
