/*
 * A Windows Forms control that paints its own button: a background image drawn from the top-left
 * corner and a caption centred in a fixed bold Tahoma font. Mouse down swaps in the pushed image
 * and a blue caption, repaints at once and plays an embedded tap sound. Mouse up restores the
 * active image and the saved caption colour. Enabling or disabling toggles between the active and
 * disabled images. Background sets come from static properties that load bitmaps by name from the
 * AuxiliarResources resources on first use and keep them, so every button built from one set
 * shares the same image objects.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;
using rsUtils;

namespace aviaE6B
{
	/// <summary>
	/// This class can used to create a customized button.It inherits Control class.
	/// </summary>
	public class CustomButton : System.Windows.Forms.Control
	{
		/// <summary>
		/// A new brush is made from penColor on every paint; this field only holds the latest one.
		/// </summary>
		private Brush mainBrush;
		private string text;
		/// <summary>
		/// The caption is drawn with this font, not with the control's Font property, so changing
		/// Font does not change how the caption looks.
		/// </summary>
		private Font font = new Font( "Tahoma", 8, FontStyle.Bold );
		/// <summary>
		/// penColor is the colour the caption is drawn in now; oldPenColor is the resting colour
		/// that mouse up and re-enabling restore, and only the constructors set it.
		/// </summary>
		private Color penColor = Color.Black;
		private Color oldPenColor = Color.Black;
		/// <summary>
		/// The background for the current state, switched between the active, pushed and disabled
		/// images by the mouse and enable handlers; null means only the caption is drawn.
		/// </summary>
		private Image ImageBack = null;

		/// <summary>
		/// Cached defaults for the one-argument constructor, filled on first read and then reused
		/// by every button that takes them.
		/// </summary>
		private static Image _SkyBlueButton;
		private static Image _silverButton;
		public static Image SkyBlueButton
		{
			get{
				if( _SkyBlueButton == null )
				{
					// A name missing from the resources yields null, so the load is tried again on
					// the next read.
					_SkyBlueButton = GetBmp("resource");
				}
				return _SkyBlueButton;
			}
		}

		public static Image SilverButton
		{
			get
			{
				if( _silverButton == null )
				{
					_silverButton = GetBmp("resource1");
				}
				return _silverButton;
			}
		}

		/// <summary>
		/// Images for the three states; OnButtonPaint draws whichever of them ImageBack points to
		/// at the time.
		/// </summary>
		public Image bkActiveButton =				null;
		public Image bkPushedButton =				null;
		public Image bkDisabledButton =				null;
		public ButtonGraphics BG =					null;

		/// <summary>
		/// Defaults to the sky blue image for the active look and the silver one for pushed; no
		/// disabled image is set, so a button built this way shows only its grey caption when
		/// disabled.
		/// </summary>
		public CustomButton(String text)
		{
			this.text = text;
			this.Paint +=new PaintEventHandler(OnButtonPaint);
			this.MouseDown+=new MouseEventHandler(CustomButton_MouseDown);
			this.MouseUp+=new MouseEventHandler(CustomButton_MouseUp);
			this.EnabledChanged+=new EventHandler(CustomButton_EnabledChanged);
			// As on the device, a tap takes no focus, so a key does not validate the selected field.
			SetStyle(ControlStyles.Selectable, false);


			// The fields start null on a new instance, so both defaults are filled here; the
			// longer constructors run this one first and then overwrite what they are given.
			if( bkActiveButton == null )
			{
				bkActiveButton = CustomButton.SkyBlueButton;
				ImageBack= bkActiveButton;
			}
			if( bkPushedButton == null )
			{
				bkPushedButton = CustomButton.SilverButton;
			}
		}

		/// <summary>
		/// Runs the text-only constructor first, then replaces the active image and the current
		/// background with the given image; the pushed image stays silver.
		/// </summary>
		public CustomButton(String text, Image imagBck ):this(text)
		{
			this.bkActiveButton = imagBck;
			this.ImageBack = bkActiveButton;
		}

		/// <summary>
		/// Sets both the current and the resting caption colour, so mouse up returns to fontColor
		/// rather than to black.
		/// </summary>
		public CustomButton(String text, Image imagBck, Color fontColor):this(text, imagBck)
		{
			this.bkActiveButton = imagBck;
			this.ImageBack = bkActiveButton;
			this.penColor = fontColor;
			this.oldPenColor = fontColor;
		}

		/// <summary>
		/// Only the pushed image differs from the three-argument form.
		/// </summary>
		public CustomButton(String text, Image imagBck, Color fontColor,Image imagBckPushed):this(text, imagBck, fontColor)
		{
			this.bkPushedButton=imagBckPushed;
		}
		/// <summary>
		/// Does not chain to the other constructors, so it repeats their event wiring itself; all
		/// three state images come from the given set, and bg must not be null or reading Active_G
		/// throws.
		/// </summary>
		public CustomButton(String text, ButtonGraphics bg, Color fontColor)
		{
			this.text = text;
			this.penColor = fontColor;
			this.oldPenColor = fontColor;

			this.Paint +=new PaintEventHandler(OnButtonPaint);
			this.MouseDown+=new MouseEventHandler(CustomButton_MouseDown);
			this.MouseUp+=new MouseEventHandler(CustomButton_MouseUp);
			this.EnabledChanged+=new EventHandler(CustomButton_EnabledChanged);
			// As on the device, a tap takes no focus, so a key does not validate the selected field.
			SetStyle(ControlStyles.Selectable, false);

			ImageBack = bg.Active_G;
			bkActiveButton = bg.Active_G;
			bkPushedButton = bg.Pushed_G;
			bkDisabledButton = bg.Disabled_G;
		}
		/// <summary>
		/// Changes only the current caption colour and does not repaint; oldPenColor is left alone,
		/// so the next mouse up or re-enable brings back the constructor's colour.
		/// </summary>
		public void setColors(Color c1)
		{
			this.penColor  = c1;
			this.mainBrush = null;
		}

		private void OnButtonPaint(Object sender,PaintEventArgs args)
		{
			int height	= this.Size.Height;
			int width	= this.Size.Width;

			Graphics g = args.Graphics;

			// The background is drawn at its own size from the top-left corner and is not
			// stretched to fit the control. A set without an image for this state (the down
			// arrow has no disabled one) draws only the caption.
			if (ImageBack != null)
				g.DrawImage(ImageBack, 0, 0);

			// Centring example: a 40 by 19 button whose caption measures 20 by 13 draws the
			// caption at (10, 3).
			SizeF sizeF= args.Graphics.MeasureString(text, font);

			mainBrush = new SolidBrush( penColor );
			args.Graphics.DrawString(text,font,mainBrush,(Size.Width-sizeF.Width)/2,(Size.Height-sizeF.Height)/2);
		}

		private void CustomButton_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Refresh repaints at once, so the pushed image and blue caption are on screen before
			// the sound is started.
			ImageBack = bkPushedButton;
			this.penColor = Color.FromArgb(11,136,168);
			Refresh();

			// The tap sound is read from the assembly's embedded O1Tap.wav stream on every press
			// and played through the Sound class from rsUtils.
			Sound sound=new Sound(Assembly.GetExecutingAssembly().GetManifestResourceStream("aviaE6B.O1Tap.wav"));
			sound.Play();
		}
		private void CustomButton_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Restores the active image and the resting caption colour that the constructors
			// stored.
			ImageBack = bkActiveButton;
			this.penColor = this.oldPenColor;
			Refresh();
		}

		/// <summary>
		/// The branch follows the current image, not the Enabled value: if the active image is
		/// showing, the button switches to the disabled image and a grey caption; any other image,
		/// including null, switches back to active. Each change therefore flips the look.
		/// </summary>
		private void CustomButton_EnabledChanged(object sender, System.EventArgs e)
		{
			if( ImageBack == bkActiveButton )
			{
				ImageBack = bkDisabledButton;
				penColor = Color.FromArgb(182,182,182);
			}
			else
			{
				ImageBack = bkActiveButton;
				this.penColor = this.oldPenColor;
			}
			Refresh();
		}

		/// <summary>
		/// Invalidate queues a repaint rather than drawing at once, unlike the mouse handlers,
		/// which call Refresh.
		/// </summary>
		public void SetText(String text) 
		{
			this.text=text;
			this.Invalidate();
		}

		/// <summary>
		/// A new ResourceManager is made on each call. GetObject returns null for a name not in the
		/// resources, and the cast throws if the object stored under the name is not a Bitmap.
		/// </summary>
		private static Bitmap GetBmp(string name)
		{
			ResourceManager rsc = new ResourceManager("aviaE6B.AuxiliarResources", Assembly.GetExecutingAssembly());

			return (Bitmap)rsc.GetObject(name);
		}

		/// <summary>
		/// The caption is kept only in the private text field that OnButtonPaint draws; setting
		/// Text goes through SetText so the button repaints.
		/// </summary>
		public override string Text
		{
			set
			{
				SetText(value);
			}
			get
			{
				return text;
			}
		}

		/// <summary>
		/// Each static set below starts empty, and its getter loads any state image still null from
		/// its own resource names, so each slot loads once and the bitmaps are shared by every
		/// button given that set. bg19x19 reads the same names as SkyBlueButton and SilverButton
		/// but loads its own bitmap objects.
		/// </summary>
		private static ButtonGraphics _bg19x19		 = new ButtonGraphics();
		public  static ButtonGraphics bg19x19
		{
			get
			{
				if( _bg19x19.Active_G == null )
				{
					_bg19x19.Active_G	 = GetBmp("resource");
				}
				if( _bg19x19.Pushed_G == null )
				{
					_bg19x19.Pushed_G	 = GetBmp("resource1");
				}
				if( _bg19x19.Disabled_G == null )
				{
					_bg19x19.Disabled_G	 = GetBmp("resource2");
				}
				return _bg19x19;
			}
		}

		private static ButtonGraphics _bg33x19 = new ButtonGraphics();
		public  static ButtonGraphics bg33x19
		{
			get
			{
				if( _bg33x19.Active_G == null )
				{
					_bg33x19.Active_G	 = GetBmp("resource3");
				}
				if( _bg33x19.Pushed_G == null )
				{
					_bg33x19.Pushed_G	 = GetBmp("resource4");
				}
				if( _bg33x19.Disabled_G == null )
				{
					_bg33x19.Disabled_G	 = GetBmp("resource5");
				}
				return _bg33x19;
			}
		}

		private static ButtonGraphics _bg40x19 = new ButtonGraphics();
		public  static ButtonGraphics bg40x19
		{
			get
			{
				if( _bg40x19.Active_G == null )
				{
					_bg40x19.Active_G = GetBmp("resource6");
				}
				if( _bg40x19.Pushed_G == null )
				{
					_bg40x19.Pushed_G = GetBmp("resource7");
				}
				if( _bg40x19.Disabled_G == null )
				{
					_bg40x19.Disabled_G = GetBmp("resource8");
				}
				return _bg40x19;
			}
		}

		private static ButtonGraphics _bg44x19 = new ButtonGraphics();
		public  static ButtonGraphics bg44x19
		{
			get
			{
				if( _bg44x19.Active_G == null )
				{
					_bg44x19.Active_G = GetBmp("resource9");
				}
				if( _bg44x19.Pushed_G == null )
				{
					_bg44x19.Pushed_G = GetBmp("resource10");
				}
				if( _bg44x19.Disabled_G == null )
				{
					_bg44x19.Disabled_G = GetBmp("resource11");
				}
				return _bg44x19;
			}
		}

		private static ButtonGraphics _bg48x19 = new ButtonGraphics();
		public  static ButtonGraphics bg48x19
		{
			get
			{
				if( _bg48x19.Active_G == null )
				{
					_bg48x19.Active_G = GetBmp("resource12");
				}
				if( _bg48x19.Pushed_G == null )
				{
					_bg48x19.Pushed_G = GetBmp("resource13");
				}
				if( _bg48x19.Disabled_G == null )
				{
					_bg48x19.Disabled_G = GetBmp("resource14");
				}
				return _bg48x19;
			}
		}

		private static ButtonGraphics _bg56x19 = new ButtonGraphics();
		public  static ButtonGraphics bg56x19
		{
			get
			{
				if( _bg56x19.Active_G == null )
				{
					_bg56x19.Active_G = GetBmp("resource15");
				}
				if( _bg56x19.Pushed_G == null )
				{
					_bg56x19.Pushed_G = GetBmp("resource16");
				}
				if( _bg56x19.Disabled_G == null )
				{
					_bg56x19.Disabled_G = GetBmp("resource17");
				}
				return _bg56x19;
			}
		}

		private static ButtonGraphics _bg85x19 = new ButtonGraphics();
		public  static ButtonGraphics bg85x19
		{
			get
			{
				if( _bg85x19.Active_G == null )
				{
					_bg85x19.Active_G = GetBmp("resource18");
				}
				if( _bg85x19.Pushed_G == null )
				{
					_bg85x19.Pushed_G = GetBmp("resource19");
				}
				if( _bg85x19.Disabled_G == null )
				{
					_bg85x19.Disabled_G = GetBmp("resource20");
				}
				return _bg85x19;
			}
		}

		private static ButtonGraphics _bg69x39 = new ButtonGraphics();
		public static ButtonGraphics bg69x39 
		{
			get
			{
				if( _bg69x39.Active_G == null )
				{
					_bg69x39.Active_G = GetBmp("resource21");
				}
				if( _bg69x39.Pushed_G == null )
				{
					_bg69x39.Pushed_G = GetBmp("resource22");
				}
				if( _bg69x39.Disabled_G == null )
				{
					_bg69x39.Disabled_G = GetBmp("resource23");
				}
				return _bg69x39;
			}
		}
		
		private static ButtonGraphics _bg1x = new ButtonGraphics();
		public static  ButtonGraphics bg1x
		{
			get
			{
				if( _bg1x.Active_G == null )
				{
					_bg1x.Active_G = GetBmp("resource24");
				}
				if( _bg1x.Pushed_G == null )
				{
					_bg1x.Pushed_G = GetBmp("resource25");
				}
				if( _bg1x.Disabled_G == null )
				{
					_bg1x.Disabled_G = GetBmp("resource26");
				}
				return _bg1x;
			}
			
		}

		private static ButtonGraphics _bgex = new ButtonGraphics();
		public static  ButtonGraphics bgex
		{
			get
			{
				if( _bgex.Active_G == null )
				{
					_bgex.Active_G = GetBmp("resource27");
				}
				if( _bgex.Pushed_G == null )
				{
					_bgex.Pushed_G = GetBmp("resource28");
				}
				if( _bgex.Disabled_G == null )
				{
					_bgex.Disabled_G = GetBmp("resource29");
				}
				return _bgex;
			}
			
		}

		private static ButtonGraphics _bgx2 = new ButtonGraphics();
		public static  ButtonGraphics bgx2
		{
			get
			{
				if( _bgx2.Active_G == null )
				{
					_bgx2.Active_G = GetBmp("resource30");
				}
				if( _bgx2.Pushed_G == null )
				{
					_bgx2.Pushed_G = GetBmp("resource31");
				}
				if( _bgx2.Disabled_G == null )
				{
					_bgx2.Disabled_G = GetBmp("resource32");
				}
				return _bgx2;
			}	
		}
		
		private static ButtonGraphics _bgx3 = new ButtonGraphics();
		public static  ButtonGraphics bgx3
		{
			get
			{
				if( _bgx3.Active_G == null )
				{
					_bgx3.Active_G = GetBmp("resource33");
				}
				if( _bgx3.Pushed_G == null )
				{
					_bgx3.Pushed_G = GetBmp("resource34");
				}
				if( _bgx3.Disabled_G == null )
				{
					_bgx3.Disabled_G = GetBmp("resource35");
				}
				return _bgx3;
			}	
		}
		
		private static ButtonGraphics _bgxy = new ButtonGraphics();
		public static  ButtonGraphics bgxy
		{
			get
			{
				if( _bgxy.Active_G == null )
				{
					_bgxy.Active_G = GetBmp("resource36");
				}
				if( _bgxy.Pushed_G == null )
				{
					_bgxy.Pushed_G = GetBmp("resource37");
				}
				if( _bgxy.Disabled_G == null )
				{
					_bgxy.Disabled_G = GetBmp("resource38");
				}
				return _bgxy;
			}
			
		}

		private static ButtonGraphics _bgaddmin = new ButtonGraphics();
		public static ButtonGraphics bgaddmin
		{
			get
			{
				if( _bgaddmin.Active_G == null )
				{
					_bgaddmin.Active_G = GetBmp("resource39");
				}
				if( _bgaddmin.Pushed_G == null )
				{
					_bgaddmin.Pushed_G = GetBmp("resource40");
				}
				if( _bgaddmin.Disabled_G == null )
				{
					_bgaddmin.Disabled_G = GetBmp("resource41");
				}
				return _bgaddmin;
			}
		}

		private static ButtonGraphics _bgsqrt = new ButtonGraphics();
		public static ButtonGraphics bgsqrt
		{
			get
			{
				if( _bgsqrt.Active_G == null )
				{
					_bgsqrt.Active_G = GetBmp("resource42");
				}
				if( _bgsqrt.Pushed_G == null )
				{
					_bgsqrt.Pushed_G = GetBmp("resource43");
				}
				if( _bgsqrt.Disabled_G == null )
				{
					_bgsqrt.Disabled_G = GetBmp("resource44");
				}
				return _bgsqrt;
			}
			
		}

		/// <summary>
		/// This set loads only the active and pushed images; Disabled_G stays null, so a disabled
		/// button using it shows only its caption.
		/// </summary>
		private static ButtonGraphics _bgdownarrow = new ButtonGraphics();
		public static ButtonGraphics bgdownarrow
		{
			get
			{
				if( _bgdownarrow.Active_G == null )
				{
					_bgdownarrow.Active_G = GetBmp("resource45");
				}
				if( _bgdownarrow.Pushed_G == null )
				{
					_bgdownarrow.Pushed_G = GetBmp("resource46");
				}
				return _bgdownarrow;
			}	
			
		}

		private static ButtonGraphics _bgBackspace = new ButtonGraphics();
		public static ButtonGraphics bgBackspace
		{
			get
			{
				if( _bgBackspace.Active_G == null )
				{
					_bgBackspace.Active_G = GetBmp("resource47");
				}
				if( _bgBackspace.Pushed_G == null )
				{
					_bgBackspace.Pushed_G = GetBmp("resource48");
				}
				if( _bgBackspace.Disabled_G == null )
				{
					_bgBackspace.Disabled_G = GetBmp("resource49");
				}
				return _bgBackspace;
			}	
			
		}

		private static ButtonGraphics _bg90x19 = new ButtonGraphics();
		public static ButtonGraphics bg90x19
		{
			get
			{
				if( _bg90x19.Active_G == null )
				{
					_bg90x19.Active_G = GetBmp("resource50");
				}
				if( _bg90x19.Pushed_G == null )
				{
					_bg90x19.Pushed_G = GetBmp("resource51");
				}
				if( _bg90x19.Disabled_G == null )
				{
					_bg90x19.Disabled_G = GetBmp("resource52");
				}
				return _bg90x19;
			}
		}

		private static ButtonGraphics _bg69x19 = new ButtonGraphics();
		public static ButtonGraphics bg69x19
		{
			get
			{
				if( _bg69x19.Active_G == null )
				{
					_bg69x19.Active_G = GetBmp("resource53");
				}
				if( _bg69x19.Pushed_G == null )
				{
					_bg69x19.Pushed_G = GetBmp("resource54");
				}
				if( _bg69x19.Disabled_G == null )
				{
					_bg69x19.Disabled_G = GetBmp("resource55");
				}
				return _bg69x19;
			}
			
		}

		private static ButtonGraphics _bg24x19 = new ButtonGraphics();
		public static ButtonGraphics bg24x19
		{
			get
			{
				if( _bg24x19.Active_G == null )
				{
					_bg24x19.Active_G = GetBmp("resource56");
				}
				if( _bg24x19.Pushed_G == null )
				{
					_bg24x19.Pushed_G = GetBmp("resource57");
				}
				if( _bg24x19.Disabled_G == null )
				{
					_bg24x19.Disabled_G = GetBmp("resource58");
				}
				return _bg24x19;
			}
		}

		private static ButtonGraphics _bg30x19 = new ButtonGraphics();
		public static ButtonGraphics bg30x19
		{
			get
			{
				if( _bg30x19.Active_G == null )
				{
					_bg30x19.Active_G = GetBmp("resource59");
				}
				if( _bg30x19.Pushed_G == null )
				{
					_bg30x19.Pushed_G = GetBmp("resource60");
				}
				if( _bg30x19.Disabled_G == null )
				{
					_bg30x19.Disabled_G = GetBmp("resource61");
				}
				return _bg30x19;
			}		
		}

		private static ButtonGraphics _bg96x19 = new ButtonGraphics();
		public  static ButtonGraphics bg96x19
		{
			get
			{
				if( _bg96x19.Active_G == null )
				{
					_bg96x19.Active_G = GetBmp("resource62");
				}
				if( _bg96x19.Pushed_G == null )
				{
					_bg96x19.Pushed_G = GetBmp("resource63");
				}
				if( _bg96x19.Disabled_G == null )
				{
					_bg96x19.Disabled_G = GetBmp("resource64");
				}
				return _bg96x19;
			}
		}

		private static ButtonGraphics _gbg19x19		 = new ButtonGraphics();
		public  static ButtonGraphics gbg19x19
		{
			get
			{
				if( _gbg19x19.Active_G == null )
				{
					_gbg19x19.Active_G	 = GetBmp("resource65");
				}
				if( _gbg19x19.Pushed_G == null )
				{
					_gbg19x19.Pushed_G	 = GetBmp("resource66");
				}
				if( _gbg19x19.Disabled_G == null )
				{
					_gbg19x19.Disabled_G	 = GetBmp("resource67");
				}
				return _gbg19x19;
			}
		}

		private static ButtonGraphics _rbg33x19 = new ButtonGraphics();
		public  static ButtonGraphics rbg33x19
		{
			get
			{
				if( _rbg33x19.Active_G == null )
				{
					_rbg33x19.Active_G	 = GetBmp("resource68");
				}
				if( _rbg33x19.Pushed_G == null )
				{
					_rbg33x19.Pushed_G	 = GetBmp("resource69");
				}
				if( _rbg33x19.Disabled_G == null )
				{
					_rbg33x19.Disabled_G	 = GetBmp("resource70");
				}
				return _rbg33x19;
			}
		}

		private static ButtonGraphics _bbg33x19 = new ButtonGraphics();
		public  static ButtonGraphics bbg33x19
		{
			get
			{
				if( _bbg33x19.Active_G == null )
				{
					_bbg33x19.Active_G	 = GetBmp("resource71");
				}
				if( _bbg33x19.Pushed_G == null )
				{
					_bbg33x19.Pushed_G	 = GetBmp("resource72");
				}
				if( _bbg33x19.Disabled_G == null )
				{
					_bbg33x19.Disabled_G	 = GetBmp("resource73");
				}
				return _bbg33x19;
			}
		}
		
		/// <summary>
		/// Like the other sets, all three images load on the first read, so that read costs three
		/// resource lookups and later reads cost none.
		/// </summary>
		private static ButtonGraphics _bbg19x19 = new ButtonGraphics();
		public  static ButtonGraphics bbg19x19
		{
			get
			{
				if( _bbg19x19.Active_G == null )
				{
					_bbg19x19.Active_G	 = GetBmp("resource74");
				}
				if( _bbg19x19.Pushed_G == null )
				{
					_bbg19x19.Pushed_G	 = GetBmp("resource75");
				}
				if( _bbg19x19.Disabled_G == null )
				{
					_bbg19x19.Disabled_G	 = GetBmp("resource76");
				}
				return _bbg19x19;
			}
		}
}
	}
