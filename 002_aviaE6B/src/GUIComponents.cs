/*
 * Custom-drawn label controls and small indexed wrappers around standard controls. LabelPanel
 * paints a background image scaled to its size, a black border and its text in a chosen colour,
 * and repaints whenever its text is set. Its static image properties load bitmaps from the
 * ProblemFormBase resources on first use and cache them for all instances. Each Indexed class
 * stores an integer fixed at construction, so a shared event handler can tell which control raised
 * an event by casting the sender and reading Index.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;

namespace aviaE6B
{
	public class LabelPanel : Control
	{		

		/// <summary>
		/// Static caches behind the image properties below, shared by every instance and filled on
		/// first access.
		/// </summary>
		public static Image _image;
		public static Image _imageBck;
		public static  Image _imageDisplay;
		public static Image _imageGreen;
		public static Image _imageRed;
		public static Image _imageBlue;
		public static Image _imageButton;
		private String text;
		private Font font = new Font(FontFamily.GenericSansSerif, 9);
		private Brush mainBrush;
		private const int cornerRadius = 5;
		private const int cornerDiam = cornerRadius * 2;
		private Image ImageBack = null;
		private Image BaseImageBack = null;
		private Color penColor = Color.Black;
		/// <summary>
		/// Divisor for the horizontal text position: 2 centres the text, and other values place it
		/// at that share of the free width less 2 pixels; for a 100-pixel control and 40-pixel
		/// text, 2 gives x = 30 and 3 gives about 19.3.
		/// </summary>
		public int talign = 2;
		public LabelPanel(string text) : base()
		{
			this.text = text;
			this.Paint += new PaintEventHandler(OnLabelPaint);
			// ImageBack is still null here, so every label starts with the button image; the other
			// constructors then replace it.
			if (ImageBack == null) {
				ImageBack = ImageButton;
			}
		}
		
		public LabelPanel(string text, Image imagBck) : this(text)  {
			ImageBack = imagBck;
		}
		
		public LabelPanel(string text, Image imagBck, Color fontColor) : this(text, imagBck)  {
			ImageBack = imagBck;
			penColor = fontColor;
		}
		
		public void setColors(Color c1) {
			penColor = c1;
			// Dropping the brush makes the next paint build one in the new colour; nothing is
			// invalidated here.
			mainBrush = null;
		}
				
		private void OnLabelPaint(Object sender, PaintEventArgs args)
		{
			// One less than the size, so the border from DrawRectangle, which spans width plus one
			// pixels, stays inside the control.
			int height = this.Size.Height - 1;
			int width = this.Size.Width - 1;
			Graphics g = args.Graphics;
			// The image is drawn twice, first stretched past the control edges, then fitted to the
			// inner rectangle on top of it.
			g.DrawImage(ImageBack, new Rectangle(0, 0, width + cornerDiam + 5, height + cornerDiam + 5),
			            new Rectangle(0, 0, ImageBack.Width, ImageBack.Height), GraphicsUnit.Pixel);
			g.DrawImage(ImageBack, new Rectangle(0, 0, width, height), new Rectangle(0, 0, ImageBack.Width, ImageBack.Height), GraphicsUnit.Pixel);
			g.DrawRectangle(Pens.Black,new Rectangle(0,0,width,height));
			SizeF size = args.Graphics.MeasureString(text, font);
			// Built on first paint and reused until setColors clears it.
			if (mainBrush == null) {
				mainBrush = new SolidBrush(penColor); 
			}
			if (talign == 2)
				args.Graphics.DrawString(text, font, mainBrush, (this.Size.Width - size.Width ) / talign, (this.Size.Height - size.Height) / 2);
			else
				args.Graphics.DrawString(text, font, mainBrush, (this.Size.Width - size.Width - 2) / talign, (this.Size.Height - size.Height) / 2);
		}
		
		public static Image ImageLbl {
			get { 
				if (_image == null) {
					_image = GetBmp("resource");
				}
				return _image;
			}
		}
		
		public static Image ImageBck {
			get { 
				if (_imageBck == null) {
					_imageBck = GetBmp("resource1");
				}
				return _imageBck;
			}
		}

		public static Image ImageDisplay {
			get { 
				if (_imageDisplay == null) {
					_imageDisplay = GetBmp("resource4");
				}
				return _imageDisplay;
			}
		}
		
		public static Color ColorBack {
			get { return Color.FromArgb(136, 136, 136); }
		}
		
		public static Image ImageGreen {
			get { 
				if (_imageGreen == null) {
					_imageGreen = GetBmp("resource2");
				}
				return _imageGreen;
			}
		}
	
		public static Image ImageRed {
			get { 
				if (_imageRed == null) {
					_imageRed = GetBmp("resource3");
				}
				return _imageRed;
			}
		}
		
		public static Image ImageBlue {
			get { 
				if (_imageBlue == null) {
					_imageBlue = GetBmp("resource4");
				}
				return _imageBlue;
			}
		}
		
		public static Image ImageButton
		{
			get {
				if (_imageButton == null) {
					_imageButton = GetBmp("resource5");
				}
				return _imageButton;
				
			}
		}
		/// <summary>
		/// Creates a ResourceManager on each call; the image properties cache the result, so each
		/// property reads its resource once. A resource that is not a Bitmap makes the cast throw.
		/// </summary>
		private static Bitmap GetBmp(string name) {
			ResourceManager rm = new ResourceManager("aviaE6B.ProblemFormBase", Assembly.GetExecutingAssembly());
			return (Bitmap)rm.GetObject(name);
		}
		
		public void SetText(string text) {
			this.text = text;
			// Invalidate queues a repaint so the new text appears; the Text property setter also
			// goes through here.
			this.Invalidate();
		}
		
		public override string Text
		{
			get
			{
				return text;
			}
			set {
				SetText(value);
			}
		}
	}
	
	public class IndexLabelPanel : LabelPanel
	{
		private int index;
		public int Index {
			get { return index; }
		}
		
		public IndexLabelPanel(String text, int index) : base(text)
		{
			this.index = index;
		}
		public IndexLabelPanel(String text, int index, Image img) : base(text, img)
		{
			this.index = index;
		}
		
		public IndexLabelPanel(String text, int index, Image img, int textalign) : base(text, img)
		{
			this.talign = textalign;
			this.index = index;
		}
		
	}
	
	public class IndexCustomButton : CustomButton
	{
		private int index;
		public int Index {
			get { return index; }
		}
		
		public IndexCustomButton(String text, int index) : base(text)
		{
			this.index = index;
		}
		
		public IndexCustomButton(String text, int index, ButtonGraphics img) : base(text, img, Color.Black)
		{
			this.index = index;
		}		
		
	}
	
	/// <summary>
	/// FieldDef.OnChangeMeasure casts its sender to this type and uses Index as the unit index;
	/// this Index hides MenuItem's own position property.
	/// </summary>
	public class IndexedMenuItem : MenuItem	{
		private int index;
		public int Index {
			get { return index; }
		}
		
		public IndexedMenuItem(int index) {
			this.index = index;
		}
	}
	
	public class IndexedTextBox : TextBox	{
		private int index;
		public int Index {
			get { return index; }
		}
		
		public IndexedTextBox(int index) {
			this.index = index;
		}
	}
	
	public class IndexedLabel : Label	{
		private int index;
		public int Index {
			get { return index; }
		}
		
		public IndexedLabel(int index) {
			this.index = index;
		}
	}
	
	public class IndexedCheckBox : CheckBox {
		private int index;
		public int Index {
			get { return index; }
		}
		
		public IndexedCheckBox(int index) {
			this.index = index;
		}
	}
	
	public class IndexedMemoryButton:Button	{
		private int index;
		public int Index {
			get { return index; }
		}
		
		public IndexedMemoryButton(int index) {
			this.index = index;
		}
	}
	
	public class IndexedPictureBox : PictureBox {
		private int index;
		public int Index {
			get { return index; }
		}
		
		public IndexedPictureBox(int index) {
			this.index = index;
		}	
	}

}
