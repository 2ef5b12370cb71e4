// Stand-in for the BarcodeLib library, which no package registry here serves: only the members
// the project calls. The bars are encoded by ZXing.Net, so the image is a real Code 128 of the text.
using System.Drawing;
using ZXing;
using ZXing.Common;
using ZXing.Rendering;

namespace BarcodeLib
{
    public enum TYPE { CODE128, CODE128C }

    public class Barcode
    {
        public TYPE EncodedType { get; set; }

        /// <summary>Draws data as a Code 128 symbol of the given size in pixels.</summary>
        public Image Encode(TYPE type, string data, Color foreColor, Color backColor, int width, int height)
        {
            EncodedType = type;
            BarcodeWriter writer = new BarcodeWriter
            {
                Format = BarcodeFormat.CODE_128,
                Options = new EncodingOptions { Width = width, Height = height, Margin = 0, PureBarcode = true },
                Renderer = new BitmapRenderer { Foreground = foreColor, Background = backColor }
            };
            return writer.Write(data);
        }
    }
}
