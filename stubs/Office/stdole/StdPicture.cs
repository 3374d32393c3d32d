// Stand-in for OLE automation's picture types (stdole): an IPictureDisp over a System.Drawing image.
using System;
using System.Drawing;

namespace stdole
{
    public interface IPictureDisp
    {
        int Handle { get; }
        int Type { get; }
        int Width { get; }
        int Height { get; }
    }

    public interface StdPicture : IPictureDisp { }

    /// <summary>A picture made from an image; Width and Height are in HIMETRIC (0.01 mm) as OLE reports them.</summary>
    public class StdPictureClass : StdPicture, IDisposable
    {
        public StdPictureClass(Image image) { Image = image ?? throw new ArgumentNullException(nameof(image)); }
        public Image Image { get; }
        IntPtr m_Handle;
        public int Handle
        {
            get
            {
                if (m_Handle == IntPtr.Zero && Image is Bitmap b) m_Handle = b.GetHbitmap();
                return m_Handle.ToInt32();
            }
        }
        public int Type => Image is Bitmap ? 1 : 4;
        public int Width => (int)Math.Round(Image.Width * 2540.0 / Image.HorizontalResolution);
        public int Height => (int)Math.Round(Image.Height * 2540.0 / Image.VerticalResolution);
        public void Dispose() => Image.Dispose();
    }
}
