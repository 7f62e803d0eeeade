// Stand-in for itext.pdfimage (PdfToImageConverter, a page renderer on top of iText 7). No PDF
// renderer is served, so the page is drawn plainly: a white page with its letters (read with
// PdfPig) at their places and its images in their bounds, two pixels to a point.
using System.Drawing;
using System.IO;
using UglyToad.PdfPig.Content;

namespace iText.PdfImage
{
    public class PdfToImageConverter
    {
        private const float Scale = 2;

        public Bitmap ConvertToBitmap(iText.Kernel.Pdf.PdfPage page)
        {
            Page content = page.Owner.Pig.GetPage(page.Number);
            var bitmap = new Bitmap((int)(content.Width * Scale), (int)(content.Height * Scale));
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                g.Clear(Color.White);
                foreach (IPdfImage image in content.GetImages())
                {
                    byte[] bytes = new iText.Kernel.Pdf.Xobject.PdfImageXObject(image).GetImageBytes(true);
                    try
                    {
                        using (var picture = Image.FromStream(new MemoryStream(bytes)))
                            g.DrawImage(picture, (float)image.Bounds.Left * Scale, (float)(content.Height - image.Bounds.Top) * Scale,
                                        (float)image.Bounds.Width * Scale, (float)image.Bounds.Height * Scale);
                    }
                    catch (System.ArgumentException)
                    {
                        // A format System.Drawing can't read stays blank.
                    }
                }
                foreach (Letter letter in content.Letters)
                {
                    if (letter.PointSize <= 0) continue;
                    using (var font = new Font(FontFamily.GenericSansSerif, (float)letter.PointSize * Scale, GraphicsUnit.Pixel))
                    {
                        // The baseline of the letter; DrawString places the top of the line.
                        float top = (float)(content.Height - letter.StartBaseLine.Y) * Scale - font.GetHeight() * 0.8f;
                        g.DrawString(letter.Value, font, Brushes.Black, (float)letter.StartBaseLine.X * Scale, top);
                    }
                }
            }
            return bitmap;
        }
    }
}
