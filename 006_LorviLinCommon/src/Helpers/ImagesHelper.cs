using System;
using System.Drawing;
using System.IO;
using System.Windows.Media.Imaging;

namespace LorviLin.Common.Helpers
{
    /// <summary>
    /// Pictures for the panes (WPF bitmaps, loaded into memory so that no file stays locked) and
    /// for the slides (a picture cropped around its centre to a ratio).
    /// </summary>
    public static class ImagesHelper
    {
        public static BitmapImage GetBitmap(byte[] bytes)
        {
            using (var stream = new MemoryStream(bytes))
            {
                var bitmap = new BitmapImage();
                bitmap.BeginInit();
                bitmap.CacheOption = BitmapCacheOption.OnLoad;
                bitmap.StreamSource = stream;
                bitmap.EndInit();
                bitmap.Freeze();
                return bitmap;
            }
        }

        public static BitmapImage LoadImageWithoutFileLock(string path) => GetBitmap(File.ReadAllBytes(path));

        public static BitmapImage LoadBitmapImage(string uri)
        {
            var bitmap = new BitmapImage(new Uri(uri, UriKind.RelativeOrAbsolute));
            bitmap.Freeze();
            return bitmap;
        }

        /// <summary>
        /// A picture from a file or pack URI, as a GDI+ image that can be drawn on.
        /// </summary>
        public static Image LoadImage(string uri)
        {
            var encoder = new PngBitmapEncoder();
            encoder.Frames.Add(BitmapFrame.Create(LoadBitmapImage(uri)));
            using (var stream = new MemoryStream())
            {
                encoder.Save(stream);
                using (var image = Image.FromStream(stream))
                {
                    return new Bitmap(image);
                }
            }
        }

        /// <summary>
        /// The largest part of the picture, around its centre, whose width and height have the ratio
        /// width / height.
        /// </summary>
        public static Image CropToMatchRatio(Image image, int width, int height)
        {
            var ratio = (double)width / height;
            var cropWidth = Math.Min(image.Width, (int)Math.Round(image.Height * ratio));
            var cropHeight = Math.Min(image.Height, (int)Math.Round(image.Width / ratio));
            var area = new Rectangle((image.Width - cropWidth) / 2, (image.Height - cropHeight) / 2, cropWidth, cropHeight);
            var cropped = new Bitmap(cropWidth, cropHeight);
            using (var graphics = Graphics.FromImage(cropped))
            {
                graphics.DrawImage(image, new Rectangle(0, 0, cropWidth, cropHeight), area, GraphicsUnit.Pixel);
            }
            return cropped;
        }
    }
}
