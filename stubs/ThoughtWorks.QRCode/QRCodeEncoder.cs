// Stand-in for the ThoughtWorks.QRCode library, which no package registry here serves: only the
// members the project calls. The symbol is encoded by QRCoder, so the image is a real QR code.
using System.Drawing;
using QRCoder;

namespace ThoughtWorks.QRCode.Codec.Data
{
    // The designer only imports this namespace.
    internal static class NamespaceMarker { }
}

namespace ThoughtWorks.QRCode.Codec
{
    public class QRCodeEncoder
    {
        public enum ENCODE_MODE { BYTE }
        public enum ERROR_CORRECTION { L }

        public ENCODE_MODE QRCodeEncodeMode { get; set; }
        public ERROR_CORRECTION QRCodeErrorCorrect { get; set; }
        /// <summary>Symbol version 1..40.</summary>
        public int QRCodeVersion { get; set; } = 7;
        /// <summary>Pixels per module.</summary>
        public int QRCodeScale { get; set; } = 4;

        public Bitmap Encode(string content)
        {
            using (QRCodeGenerator generator = new QRCodeGenerator())
            using (QRCodeData data = generator.CreateQrCode(content, QRCodeGenerator.ECCLevel.L, true, false,
                QRCodeGenerator.EciMode.Default, QRCodeVersion))
            {
                int modules = data.ModuleMatrix.Count;
                Bitmap bmp = new Bitmap(modules * QRCodeScale, modules * QRCodeScale);
                using (Graphics g = Graphics.FromImage(bmp))
                {
                    g.Clear(Color.White);
                    for (int y = 0; y < modules; y++)
                        for (int x = 0; x < modules; x++)
                            if (data.ModuleMatrix[y][x])
                                g.FillRectangle(Brushes.Black, x * QRCodeScale, y * QRCodeScale, QRCodeScale, QRCodeScale);
                }
                return bmp;
            }
        }
    }
}
