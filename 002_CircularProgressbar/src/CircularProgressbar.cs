/*
 * Draws a circular progress indicator: UpdateProgress stores a percentage and invalidates, and the
 * Paint handler wired in InitializeComponent redraws. Each paint derives a red-to-green colour
 * from the percentage, fills a clockwise pie slice, covers its centre with a white disc to leave a
 * ring, and writes the percentage inside.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
namespace CircularProgressbar
{
    public class CircularProgressbar : UserControl
    {
        private int progress;
        private int red = 255;
        private int green = 0;
        private int blue = 0;

        public CircularProgressbar()
        {
            this.progress = 0;
            InitializeComponent();
        }

        private void CircularProgressbar_Paint(object sender, PaintEventArgs e)
        {
            // Green rises 5 per percent and caps at 255 from 51; red falls after 51, e.g. 60 gives
            // red 255 - 11*5 = 200, and 100 gives 0.
            green = progress * 5;
            if (progress > 51)
            {
                red = 255 - (progress - 49) * 5;
            }
            else
            {
                red = 255;
            }

            if (green >= 255)
            {
                green = 255;
            }

            if (red <= 0)
            {
                red = 0;
            }

            e.Graphics.TranslateTransform(Width / 2, Height / 2);
            // With -90 degrees, angle 0 points up, so the slice grows clockwise from the top, 3.6
            // degrees per percent.
            e.Graphics.RotateTransform(-90);
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            Pen pen = new Pen(Color.FromArgb(red, green, blue));
            Rectangle rect = new Rectangle(-Width / 2 + 3, -Height / 2 + 3, Width - 6, Height - 6);
            e.Graphics.DrawPie(pen, rect, 0, (int)(progress * 3.6));
            using (var brush = new SolidBrush(Color.FromArgb(red, green, blue)))
                e.Graphics.FillPie(brush, rect, 0, (int)(progress * 3.6));
            pen.Dispose();
            pen = new Pen(Color.White);
            // Inset 10 px against the slice's 3 px, leaving a 7 px coloured ring.
            rect = new Rectangle(-Width / 2 + 10, -Height / 2 + 10, Width - 20, Height - 20);
            e.Graphics.DrawPie(pen, rect, 0, 360);
            using (var brush = new SolidBrush(Color.White))
                e.Graphics.FillPie(brush, rect, 0, 360);
            pen.Dispose();
            // Undoes only the rotation so text is upright around the still-translated centre.
            e.Graphics.RotateTransform(90);

            var stringFormat = new StringFormat();
            stringFormat.LineAlignment = StringAlignment.Center;
            stringFormat.Alignment = StringAlignment.Center;
            using (var font = new Font("B Titr", 24, FontStyle.Bold))
            using (var brush = new SolidBrush(Color.FromArgb(red , green, blue)))
                e.Graphics.DrawString(progress.ToString() + "%", font, brush, rect, stringFormat);
            stringFormat.Dispose();
        }

        public void UpdateProgress(int progress)
        {
            this.progress = progress;
            // The repaint recomputes colours from the new value.
            Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            // 
            // CircularProgressbar
            // 
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.DoubleBuffered = true;
            this.Name = "CircularProgressbar";
            this.Size = new System.Drawing.Size(130, 130);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.CircularProgressbar_Paint);
            this.ResumeLayout(false);
        }

        private System.ComponentModel.IContainer components = null;
    }
}
