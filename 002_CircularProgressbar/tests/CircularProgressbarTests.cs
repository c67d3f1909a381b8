using System;
using System.Drawing;
using System.Windows.Forms;
using Xunit;

public class CircularProgressbarTests
{
    // The control's painting after UpdateProgress, as a form shows it.
    private static Bitmap Paint(int progress)
    {
        using (var form = new Form())
        {
            var bar = new CircularProgressbar.CircularProgressbar();
            form.Controls.Add(bar);
            form.Show();
            // Square again after the form scales it, so that the ring is a circle.
            bar.Size = new Size(130, 130);
            bar.UpdateProgress(progress);
            var bitmap = new Bitmap(bar.Width, bar.Height);
            bar.DrawToBitmap(bitmap, new Rectangle(0, 0, bar.Width, bar.Height));
            return bitmap;
        }
    }

    // The pixel in the middle of the ring at an angle clockwise from 12 o'clock.
    private static Color Ring(Bitmap bitmap, double degrees)
    {
        double radians = degrees * Math.PI / 180;
        return bitmap.GetPixel(65 + (int)(58 * Math.Sin(radians)), 65 - (int)(58 * Math.Cos(radians)));
    }

    [Theory]
    [InlineData(30, 255, 150)]
    [InlineData(60, 200, 255)]
    public void UpdateProgressPaintsTheSweptRingInItsColourAndAWhiteCentre(int progress, int red, int green)
    {
        using (Bitmap bitmap = Paint(progress))
        {
            Assert.Equal(Color.FromArgb(red, green, 0).ToArgb(), Ring(bitmap, progress * 3.6 / 2).ToArgb());
            Assert.NotEqual(Color.FromArgb(red, green, 0).ToArgb(), Ring(bitmap, progress * 3.6 + 20).ToArgb());
            Assert.Equal(Color.White.ToArgb(), bitmap.GetPixel(65, 20).ToArgb());
        }
    }
}
