using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace aviaE6B
{
	/// <summary>
	/// Holds ChildPanels and shows one at a time; btnPanel, at its bottom left, shows the next one.
	/// </summary>
	public class RollingPanel : Panel
	{
		public CustomButton btnPanel;
		private ArrayList childs = new ArrayList();
		private int activeProblem = 0;
		/// <summary>
		/// With cycle, btnPanel goes from the last panel back to the first.
		/// </summary>
		private bool cycle;

		/// <summary>
		/// Takes the first count panels and shows the first. The step is not used: the panels change
		/// at once.
		/// </summary>
		public RollingPanel(Size psize, Point plocation, bool cycle, ChildPanel[] panels, int step, int count)
		{
			this.Size = psize;
			this.Location = plocation;
			this.cycle = cycle;
			btnPanel = new CustomButton("", CustomButton.bgdownarrow, Color.Black);
			btnPanel.Size = new Size(21, 19);
			btnPanel.Location = new Point(0, psize.Height - 20);
			btnPanel.Click += new EventHandler(btnPanel_Click);
			Controls.Add(btnPanel);
			for (int i = 0; i < count; i++)
				AddChildPanel(panels[i]);
			SlideActiveProblem(0);
		}

		/// <summary>
		/// Appends a panel, filling this one from its top-left corner, and shows it.
		/// </summary>
		public void AddChildPanel(ChildPanel panel)
		{
			panel.Location = new Point(0, 0);
			panel.Size = this.Size;
			childs.Add(panel);
			Controls.Add(panel);
			SlideActiveProblem(childs.Count - 1);
		}

		public void SlideActiveProblem(int index)
		{
			for (int i = 0; i < childs.Count; i++)
			{
				ChildPanel child = (ChildPanel)childs[i];
				child.active = (i == index);
				child.Visible = child.active;
			}
			activeProblem = index;
			btnPanel.BringToFront();
		}

		public int ActiveProblem
		{
			get { return activeProblem; }
		}

		public int TotalChilds
		{
			get { return childs.Count; }
		}

		private void btnPanel_Click(object sender, EventArgs e)
		{
			if (activeProblem + 1 < childs.Count)
				SlideActiveProblem(activeProblem + 1);
			else if (cycle)
				SlideActiveProblem(0);
		}
	}
}
