// Stand-in for Infragistics.Win's Appearance, GradientStyle, UIElementBorderStyle and
// Infragistics.Win.Misc.UltraLabel (commercial WinForms controls, not to be had here), as far as
// 020 lorviDor and 015 obraNix use them: a Label that paints the appearance's gradient, text
// alignment and inset/raised borders. Appearance and UltraLabel are partial so other stand-in
// files can add members.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public enum GradientStyle { Default, None, Vertical, Horizontal, ForwardDiagonal, BackwardDiagonal }

    public enum UIElementBorderStyle { Default, None, Solid, Inset, Raised, Dotted, Dashed }

    /// <summary>Colours, gradient and text alignment of an element; only what is set is used.</summary>
    public partial class Appearance
    {
        public Color BackColor { get; set; } = Color.Empty;
        public Color BackColor2 { get; set; } = Color.Empty;
        public GradientStyle BackGradientStyle { get; set; } = GradientStyle.Default;
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BorderColor { get; set; } = Color.Empty;
        public Cursor Cursor { get; set; }
        public string TextHAlignAsString { get; set; } = "Default";
        public string TextVAlignAsString { get; set; } = "Default";
    }
}

namespace Infragistics.Win.Misc
{
    /// <summary>A Label drawn from its Appearance and border styles.</summary>
    public partial class UltraLabel : Label
    {
        private Appearance appearance = new Appearance();
        private UIElementBorderStyle outer = UIElementBorderStyle.Default, inner = UIElementBorderStyle.Default;
        private Size innerPadding = Size.Empty;
        private Image copiedFrom;
        private Bitmap copy;

        public UltraLabel()
        {
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
        }

        public Appearance Appearance
        {
            get { return appearance; }
            set { appearance = value ?? new Appearance(); Invalidate(); }
        }

        public UIElementBorderStyle BorderStyleOuter
        {
            get { return outer; }
            set { outer = value; Invalidate(); }
        }

        public UIElementBorderStyle BorderStyleInner
        {
            get { return inner; }
            set { inner = value; Invalidate(); }
        }

        public Size InnerBorderPadding
        {
            get { return innerPadding; }
            set { innerPadding = value; Invalidate(); }
        }

        // A transparent label shows its parent's colour and image (a PictureBox's Image) below it.
        // Mono's own transparent painting leaves out the Image and leaves the clip offset, so it
        // is done here.
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            Image img = (Parent as PictureBox)?.Image ?? Parent?.BackgroundImage;
            if (BackColor.A == 255 || Parent == null) { base.OnPaintBackground(e); return; }
            using (var b = new SolidBrush(Parent.BackColor)) e.Graphics.FillRectangle(b, ClientRectangle);
            if (img != null)
            {
                // A JPEG-decoded image does not draw onto a Mono X11 surface; an ARGB copy does.
                if (!ReferenceEquals(img, copiedFrom)) { copy?.Dispose(); copy = new Bitmap(img); copiedFrom = img; }
                e.Graphics.DrawImage(copy, -Left, -Top, copy.Width, copy.Height);
            }
            if (BackColor.A > 0) using (var b = new SolidBrush(BackColor)) e.Graphics.FillRectangle(b, ClientRectangle);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Rectangle r = ClientRectangle;
            if (r.Width <= 0 || r.Height <= 0) return;
            Color back = appearance.BackColor.IsEmpty ? BackColor : appearance.BackColor;
            LinearGradientMode? mode = null;
            switch (appearance.BackGradientStyle)
            {
                case GradientStyle.Vertical: mode = LinearGradientMode.Vertical; break;
                case GradientStyle.Horizontal: mode = LinearGradientMode.Horizontal; break;
                case GradientStyle.ForwardDiagonal: mode = LinearGradientMode.ForwardDiagonal; break;
                case GradientStyle.BackwardDiagonal: mode = LinearGradientMode.BackwardDiagonal; break;
            }
            // This stub draws only the four linear gradient styles, and any other style or a
            // missing BackColor2 falls back to a flat fill. Infragistics also offers further
            // gradients such as circular and elliptical ones.
            if (mode.HasValue && !appearance.BackColor2.IsEmpty)
                using (var b = new LinearGradientBrush(r, back, appearance.BackColor2, mode.Value)) e.Graphics.FillRectangle(b, r);
            else if (!appearance.BackColor.IsEmpty)
                using (var b = new SolidBrush(back)) e.Graphics.FillRectangle(b, r);

            if (!string.IsNullOrEmpty(Text))
            {
                var f = new StringFormat
                {
                    Alignment = Align(appearance.TextHAlignAsString, "Left", "Center", "Right"),
                    LineAlignment = Align(appearance.TextVAlignAsString, "Top", "Middle", "Bottom"),
                };
                Color fore = appearance.ForeColor.IsEmpty ? ForeColor : appearance.ForeColor;
                using (var b = new SolidBrush(fore)) e.Graphics.DrawString(Text, Font, b, r, f);
            }

            DrawBorder(e.Graphics, r, outer);
            r.Inflate(-1 - innerPadding.Width, -1 - innerPadding.Height);
            if (r.Width > 0 && r.Height > 0) DrawBorder(e.Graphics, r, inner);
        }

        private static StringAlignment Align(string s, string near, string center, string far)
        {
            if (string.Equals(s, center, StringComparison.OrdinalIgnoreCase)) return StringAlignment.Center;
            if (string.Equals(s, far, StringComparison.OrdinalIgnoreCase)) return StringAlignment.Far;
            if (string.Equals(s, near, StringComparison.OrdinalIgnoreCase)) return StringAlignment.Near;
            return StringAlignment.Near;
        }

        private void DrawBorder(Graphics g, Rectangle r, UIElementBorderStyle style)
        {
            Color c = appearance.BorderColor.IsEmpty ? SystemColors.ControlDark : appearance.BorderColor;
            switch (style)
            {
                case UIElementBorderStyle.Inset: ControlPaint.DrawBorder3D(g, r, Border3DStyle.SunkenOuter); break;
                case UIElementBorderStyle.Raised: ControlPaint.DrawBorder3D(g, r, Border3DStyle.RaisedInner); break;
                case UIElementBorderStyle.Solid: ControlPaint.DrawBorder(g, r, c, ButtonBorderStyle.Solid); break;
                case UIElementBorderStyle.Dotted: ControlPaint.DrawBorder(g, r, c, ButtonBorderStyle.Dotted); break;
                case UIElementBorderStyle.Dashed: ControlPaint.DrawBorder(g, r, c, ButtonBorderStyle.Dashed); break;
            }
        }
    }
}
