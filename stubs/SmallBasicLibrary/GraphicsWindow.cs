// Stand-in for the Small Basic library's GraphicsWindow, with only what the Šareni kalkulator
// calls: a Windows Forms window that keeps what is drawn on it.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Microsoft.SmallBasic.Library
{
    public static class GraphicsWindow
    {
        internal static readonly Canvas Window = new Canvas();
        static Color brush = Color.Black;
        static Color pen = Color.Black;
        static float penWidth = 1;
        static float fontSize = 12;
        static Point mouse;

        public static event SmallBasicCallback MouseDown;
        public static event SmallBasicCallback KeyDown;

        public static Primitive BackgroundColor { set => Window.BackColor = ToColor(value); }
        public static Primitive BrushColor { set => brush = ToColor(value); }
        public static Primitive PenColor { set => pen = ToColor(value); }
        public static Primitive PenWidth { set => penWidth = (float)value.Number; }
        public static Primitive FontSize { set => fontSize = (float)value.Number; }
        public static Primitive Title { set => Window.Text = value.Text; }

        /// <summary>The width of the drawing area.</summary>
        public static Primitive Width { set => Window.ClientSize = new Size((int)value.Number, Window.ClientSize.Height); }

        /// <summary>The height of the drawing area.</summary>
        public static Primitive Height { set => Window.ClientSize = new Size(Window.ClientSize.Width, (int)value.Number); }

        public static Primitive CanResize
        {
            set
            {
                bool resizable = value.Text.Equals("True", StringComparison.OrdinalIgnoreCase) || value.Number != 0;
                Window.FormBorderStyle = resizable ? FormBorderStyle.Sizable : FormBorderStyle.FixedSingle;
                Window.MaximizeBox = resizable;
            }
        }

        /// <summary>Where the pointer was at the last mouse press, in the drawing area.</summary>
        public static Primitive MouseX => mouse.X;

        public static Primitive MouseY => mouse.Y;

        /// <summary>The name of the last key pressed, such as D7, NumPad7, Add or Return.</summary>
        public static Primitive LastKey { get; private set; }

        public static void Show()
        {
            Window.Show();
        }

        public static void FillRectangle(Primitive x, Primitive y, Primitive width, Primitive height)
        {
            using (Brush b = new SolidBrush(brush))
            {
                Draw(g => g.FillRectangle(b, (float)x.Number, (float)y.Number, (float)width.Number, (float)height.Number));
            }
        }

        public static void DrawRectangle(Primitive x, Primitive y, Primitive width, Primitive height)
        {
            using (Pen p = new Pen(pen, penWidth))
            {
                Draw(g => g.DrawRectangle(p, (float)x.Number, (float)y.Number, (float)width.Number, (float)height.Number));
            }
        }

        public static void DrawLine(Primitive x1, Primitive y1, Primitive x2, Primitive y2)
        {
            using (Pen p = new Pen(pen, penWidth))
            {
                Draw(g => g.DrawLine(p, (float)x1.Number, (float)y1.Number, (float)x2.Number, (float)y2.Number));
            }
        }

        public static void DrawText(Primitive x, Primitive y, Primitive text)
        {
            // In this stub, DrawText wraps the text at the bitmap's width, unlike Small Basic's
            // DrawText, which draws the text without wrapping it to any width.
            DrawBoundText(x, y, Window.Picture.Width, text);
        }

        /// <summary>Draws the text wrapped to the given width.</summary>
        public static void DrawBoundText(Primitive x, Primitive y, Primitive width, Primitive text)
        {
            using (Font font = new Font(FontFamily.GenericSansSerif, fontSize))
            using (Brush b = new SolidBrush(brush))
            {
                Draw(g => g.DrawString(text.Text, font, b, new RectangleF((float)x.Number, (float)y.Number, (float)width.Number, Window.Picture.Height)));
            }
        }

        /// <summary>A colour by name, in any case; a name that is no colour draws nothing.</summary>
        static Color ToColor(Primitive name)
        {
            KnownColor known;
            // Only colour names are read here; Small Basic also accepts hexadecimal #RRGGBB text,
            // which this stub turns into Color.Empty.
            return Enum.TryParse(name.Text, true, out known) ? Color.FromKnownColor(known) : Color.Empty;
        }

        static void Draw(Action<Graphics> paint)
        {
            using (Graphics g = Graphics.FromImage(Window.Picture))
            {
                paint(g);
            }
            Window.Invalidate();
        }

        internal sealed class Canvas : Form
        {
            internal readonly Bitmap Picture = new Bitmap(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height);

            internal Canvas()
            {
                DoubleBuffered = true;
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                e.Graphics.DrawImageUnscaled(Picture, 0, 0);
            }

            protected override void OnMouseDown(MouseEventArgs e)
            {
                base.OnMouseDown(e);
                mouse = e.Location;
                GraphicsWindow.MouseDown?.Invoke();
            }

            protected override void OnKeyDown(KeyEventArgs e)
            {
                base.OnKeyDown(e);
                // Keys.Return and Keys.Enter are one key, which Mono names Enter.
                LastKey = e.KeyCode == Keys.Return ? "Return" : e.KeyCode.ToString();
                GraphicsWindow.KeyDown?.Invoke();
            }
        }
    }
}
