// A plain stand-in for Windows Image Acquisition's automation objects (Interop.WIA), with only
// the members KhmerOCR calls. The "scanner" is a file: ShowAcquireImage reads the page image from
// the file that the environment variable KHMEROCR_SCAN_IMAGE names, and returns null, as a
// cancelled scan does, when the variable is not set.
using System;
using System.IO;

namespace WIA
{
    public enum WiaDeviceType { ScannerDeviceType = 1 }
    public enum WiaImageIntent { TextIntent = 4 }
    public enum WiaImageBias { MaximizeQuality = 131072 }

    public class CommonDialog
    {
        public ImageFile ShowAcquireImage(WiaDeviceType DeviceType, WiaImageIntent Intent, WiaImageBias Bias, string FormatID, bool AlwaysSelectDevice, bool UseCommonUI, bool CancelError)
        {
            string path = Environment.GetEnvironmentVariable("KHMEROCR_SCAN_IMAGE");
            if (string.IsNullOrEmpty(path))
            {
                return null;
            }
            return new ImageFile(File.ReadAllBytes(path));
        }
    }

    public class ImageFile
    {
        private byte[] data;

        public ImageFile(byte[] data)
        {
            this.data = data;
        }

        // Like WIA's, SaveFile refuses to overwrite an existing file.
        public void SaveFile(string Filename)
        {
            using (FileStream stream = new FileStream(Filename, FileMode.CreateNew))
            {
                stream.Write(data, 0, data.Length);
            }
        }
    }
}
