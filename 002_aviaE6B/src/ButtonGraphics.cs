using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace aviaE6B
{
	/// <summary>
	/// Agrupa las imágenes de los botones.
	/// </summary>
	/// 
	public class ButtonGraphics
	{

		public Image Active_G = null;
		public Image Pushed_G = null;
		public Image Disabled_G = null; // Elemento no implementado en esta versión.

		public ButtonGraphics(){
		}

		/// <summary>
		/// Disabled_G stays null with this constructor.
		/// </summary>
		public ButtonGraphics(Image activeg, Image pushed){
			Active_G = activeg;
			Pushed_G = pushed;
		}

		/// <summary>
		/// Chains to the two-image constructor, then sets the disabled image.
		/// </summary>
		public ButtonGraphics(Image activeg, Image pushed, Image disabledg):this(activeg,pushed){
			Disabled_G = disabledg;
		}
	}
}
