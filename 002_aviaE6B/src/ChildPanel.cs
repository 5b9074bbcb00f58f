/*
 * A Windows Forms panel that carries a name and an active flag, optionally sized and placed when
 * constructed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace aviaE6B
{
	public class ChildPanel : Panel
	{
		public String Name;
		public bool active = false;
		public ChildPanel(Size psize, Point plocation, String name)
		{
			this.Size = psize;
			this.Location = plocation;
			this.Name = name;
		}
		public ChildPanel()
		{
		}
	}
}
