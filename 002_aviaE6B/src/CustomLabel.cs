/*
 * Draws text straight onto a Graphics the caller supplies, wrapped inside a 240 by 50 box whose
 * top-left is the given point. Only the five-argument constructor draws at once; the others store
 * values for a later DrawLabel call, which needs that Graphics still valid.
 */
using System;
using System.Drawing;
using System.Windows.Forms;


namespace aviaE6B
{
	public class CustomLabel
	{

		private string _Text;
		private Font _Font = new Font( "Tahoma", 9, FontStyle.Regular );
		private Color _FontColor = Color.Black;
		private Graphics _g;
		private Point _Location;

		public CustomLabel()
		{}

		public CustomLabel( string text, Point loc, Graphics g )
		{
			this._Text = text;
			this._Location = loc;
			this._g = g;
		}

		public CustomLabel( string text, Font font, Point loc, Graphics g ) : this ( text, loc, g )
		{
			this._Font = font;
		}

		public CustomLabel( string text, Font font, Color fColor, Point loc, Graphics g ) : this ( text, font, loc, g )
		{
			this._FontColor = fColor;

			this.DrawLabel();
		}

		public void DrawLabel()
		{
			SolidBrush brush = new SolidBrush( this._FontColor );
			RectangleF rect = new RectangleF((float)this._Location.X,
				(float)this._Location.Y,
				240.0f,
				50.0f );
			// A drawing error is shown in a message box rather than thrown, and the brush is
			// disposed either way.
			try
			{
				this._g.DrawString( this._Text, this._Font, brush, rect );
			}
			catch ( Exception e )
			{
				MessageBox.Show( e.Message );
			}
			finally { brush.Dispose(); }
		}
	}
}
