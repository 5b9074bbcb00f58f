/*
 * Draws text onto a caller-supplied Graphics surface, clipped to a 240 by 50 pixel box at the
 * given point. Only the five-argument constructor draws at once; the others just store their
 * arguments, so DrawLabel must be called after them.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Settings
{
	public class CustomLabel
	{
		private Font _Font = new Font("Tahoma", 9, FontStyle.Regular);
		private Color _FontColor = Color.Black;
		private string _Text;
		private Graphics _g;
		private Point _Location;

		public CustomLabel()
		{

		}

		public CustomLabel(string text, Point loc, Graphics g)
		{
			_Text = text;
			_Location = loc;
			_g = g;
		}

		public CustomLabel(string text, Font font, Point loc, Graphics g)
			: this(text, loc, g)
		{
			_Font = font;
		}

		public CustomLabel(string text, Font font, Color fColor, Point loc, Graphics g)
			: this(text, font, loc, g)
		{
			_FontColor = fColor;
			DrawLabel();
		}

		public void DrawLabel()
		{
			SolidBrush sb = new SolidBrush(_FontColor);
			Rectangle boundsRect = new Rectangle(_Location.X, _Location.Y, 240, 50);

			// Drawing errors go to a message box rather than to the caller, and the finally block
			// disposes the brush either way.
			try
			{
				_g.DrawString(_Text, _Font, sb, boundsRect);
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message);
			}
			finally{ sb.Dispose(); }
		}
	}
}
