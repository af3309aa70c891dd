using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace System.Drawing
{
    /// <summary>
    /// Pixel filters. Each reads the source through LockBits as 32bpp BGRA and returns a new
    /// Bitmap; the source is left unchanged.
    /// </summary>
    public static class ExtBitmap
    {
        // 3x3 and 5x5 Gaussian kernels. Type 1 uses the common 1/159 5x5 kernel, Type 2 the
        // binomial 1/256 one; both subtract from the same 3x3 binomial blur.
        private static readonly double[,] Gaussian3x3 = { { 1, 2, 1 }, { 2, 4, 2 }, { 1, 2, 1 } };
        private static readonly double[,] Gaussian5x5Type1 = { { 2, 4, 5, 4, 2 }, { 4, 9, 12, 9, 4 }, { 5, 12, 15, 12, 5 }, { 4, 9, 12, 9, 4 }, { 2, 4, 5, 4, 2 } };
        private static readonly double[,] Gaussian5x5Type2 = { { 1, 4, 6, 4, 1 }, { 4, 16, 24, 16, 4 }, { 6, 24, 36, 24, 6 }, { 4, 16, 24, 16, 4 }, { 1, 4, 6, 4, 1 } };

        /// <summary>
        /// Scales each channel by level / 255: 255 keeps the channel, 0 removes it.
        /// </summary>
        public static Bitmap ColorBalance(Bitmap sourceBitmap, byte blueLevel, byte greenLevel, byte redLevel)
        {
            byte[] pixels = GetPixels(sourceBitmap);
            for (int k = 0; k < pixels.Length; k += 4)
            {
                pixels[k] = (byte)(pixels[k] * blueLevel / 255);
                pixels[k + 1] = (byte)(pixels[k + 1] * greenLevel / 255);
                pixels[k + 2] = (byte)(pixels[k + 2] * redLevel / 255);
            }
            return FromPixels(pixels, sourceBitmap.Width, sourceBitmap.Height);
        }

        public static Bitmap DifferenceOfGaussians3x5Type1(Bitmap sourceBitmap, bool grayscale, bool invert, int bias)
        {
            return DifferenceOfGaussians(sourceBitmap, Gaussian5x5Type1, 159, grayscale, invert, bias);
        }

        public static Bitmap DifferenceOfGaussians3x5Type2(Bitmap sourceBitmap, bool grayscale, bool invert, int bias)
        {
            return DifferenceOfGaussians(sourceBitmap, Gaussian5x5Type2, 256, grayscale, invert, bias);
        }

        /// <summary>
        /// 3x3 blur minus 5x5 blur, done as one 5x5 convolution; edge pixels repeat outwards.
        /// The bias is added to the difference, then the result is clamped and optionally inverted.
        /// </summary>
        private static Bitmap DifferenceOfGaussians(Bitmap sourceBitmap, double[,] gaussian5x5, double factor5x5, bool grayscale, bool invert, int bias)
        {
            int width = sourceBitmap.Width, height = sourceBitmap.Height;
            byte[] pixels = GetPixels(sourceBitmap);
            byte[] result = new byte[pixels.Length];

            if (grayscale)
            {
                for (int k = 0; k < pixels.Length; k += 4)
                    pixels[k] = pixels[k + 1] = pixels[k + 2] = (byte)(pixels[k] * 0.11 + pixels[k + 1] * 0.59 + pixels[k + 2] * 0.3);
            }

            double[,] kernel = new double[5, 5];
            for (int ky = 0; ky < 5; ky++)
                for (int kx = 0; kx < 5; kx++)
                    kernel[ky, kx] = -gaussian5x5[ky, kx] / factor5x5 + (ky > 0 && ky < 4 && kx > 0 && kx < 4 ? Gaussian3x3[ky - 1, kx - 1] / 16 : 0);

            for (int y = 0; y < height; y++)
            {
                for (int x = 0; x < width; x++)
                {
                    double blue = 0, green = 0, red = 0;
                    for (int ky = 0; ky < 5; ky++)
                    {
                        int row = Math.Min(height - 1, Math.Max(0, y + ky - 2)) * width;
                        for (int kx = 0; kx < 5; kx++)
                        {
                            int offset = (row + Math.Min(width - 1, Math.Max(0, x + kx - 2))) * 4;
                            double weight = kernel[ky, kx];
                            blue += pixels[offset] * weight;
                            green += pixels[offset + 1] * weight;
                            red += pixels[offset + 2] * weight;
                        }
                    }

                    int k = (y * width + x) * 4;
                    result[k] = Channel(blue + bias, invert);
                    result[k + 1] = Channel(green + bias, invert);
                    result[k + 2] = Channel(red + bias, invert);
                    result[k + 3] = pixels[k + 3];
                }
            }
            return FromPixels(result, width, height);
        }

        private static byte Channel(double value, bool invert)
        {
            byte b = (byte)Math.Max(0, Math.Min(255, Math.Round(value)));
            return invert ? (byte)(255 - b) : b;
        }

        /// <summary>
        /// The picture's pixels as B, G, R, A bytes, row after row with no padding.
        /// </summary>
        internal static byte[] GetPixels(Bitmap sourceBitmap)
        {
            BitmapData data = sourceBitmap.LockBits(new Rectangle(0, 0, sourceBitmap.Width, sourceBitmap.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
            byte[] pixels = new byte[data.Stride * data.Height];
            Marshal.Copy(data.Scan0, pixels, 0, pixels.Length);
            sourceBitmap.UnlockBits(data);
            return pixels;
        }

        internal static Bitmap FromPixels(byte[] pixels, int width, int height)
        {
            Bitmap bitmap = new Bitmap(width, height, PixelFormat.Format32bppArgb);
            BitmapData data = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
            Marshal.Copy(pixels, 0, data.Scan0, pixels.Length);
            bitmap.UnlockBits(data);
            return bitmap;
        }
    }
}
