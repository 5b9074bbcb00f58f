/*
 * Runs a problem screen where each problem name gets a panel of rows (label, value box, unit
 * button, memory button) on a rolling panel, and a built-in keypad with three pages of function
 * keys edits whichever value box is active. Choosing a problem calls SetFields(ProblemDef), which
 * removes the previous rows. AddPanelProblems then finds or creates that problem's panel, and
 * SetFields(ProblemDef, Control) rebuilds the rows, whose controls share one index per field.
 * Clicking a value box makes it active and loads its text into currentEntry. The keypad handlers
 * then edit currentEntry and the shared leftValue, rightValue and opValue state, and Compute or
 * OnValidating parse the text back into the field and ask the problem to update the others. A
 * field in the "HMS" unit switches the keypad to a time mode that only appends digits and colons.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using System.Resources;
using System.Text;

namespace aviaE6B
{
	/// <summary>
	/// Shows one problem at a time, but keeps up to 20 problem panels in a rolling panel so
	/// ProblemDownArrow can step back through them.
	/// </summary>
	public class ProblemForm : ProblemFormBase
	{
		/// <summary>
		/// Number of filled slots in RollingProblems and ProblemPanels. Both arrays hold 20, so at
		/// most 20 distinct problem names can be added.
		/// </summary>
		private int NProblems = 0;
		/// <summary>
		/// Function-key pages for the calculator's rolling panel; LoadCalculator fills slots 0 to 2
		/// and leaves slot 3 unset.
		/// </summary>
		private ChildPanel[] cpanels;
		/// <summary>
		/// Background image for the first function-key page.
		/// </summary>
		private System.Windows.Forms.PictureBox pictureBox2;

		//each arrow points toward the value field
		private int  ActiveDisplayIndex = -1;

		//buttons for calculator
		private CustomButton button0;
		private CustomButton button1;
		private CustomButton button2;
		private CustomButton button3;
		private CustomButton button4;
		private CustomButton button5;
		private CustomButton button6;
		private CustomButton button7;
		private CustomButton button8;
		private CustomButton button9;
		private CustomButton buttonDot;
		private CustomButton buttoneq;
		private CustomButton buttondiv;
		private CustomButton buttonMul;
		private CustomButton buttonMin;
		private CustomButton buttonAdd;
		private CustomButton buttonClear;
		private CustomButton buttonSign;
		private CustomButton buttonMP;
		private CustomButton buttonRecall;

		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.Panel panel6;
		private System.Windows.Forms.Panel panelmems;
		private CustomButton btnSin;
		private CustomButton btnASin;
		private CustomButton btnACos;
		private CustomButton btnCos;
		private CustomButton btnATan;
		private CustomButton btnTan;
		private CustomButton btnBackspace;
		private CustomButton btnClearE;
		private CustomButton btnSqrt;
		private CustomButton btn1perx;
		private CustomButton btnx2;
		private CustomButton btnxy;
		private CustomButton btnex;
		private CustomButton btnx3;
		private CustomButton btnLn;
		private CustomButton btnPercent;
		private CustomButton btn2points;
			
		//problem panel
		private System.Windows.Forms.PictureBox pictureBox1;

		//calculator panel
		private CustomButton btnCompute;
		/// <summary>
		/// RollingProblems[i] and ProblemPanels[i] describe the same problem; ProblemDownArrow_Click
		/// indexes RollingProblems with the rolling panel's position.
		/// </summary>
		private ProblemDef[] RollingProblems;
		/// <summary>
		/// Rolling panel holding the three function-key pages, placed under the problem area at (1,
		/// 188).
		/// </summary>
		private RollingPanel rPanel;
		/// <summary>
		/// One ChildPanel per problem name, looked up by Name in AddPanelProblems; only the first
		/// NProblems slots are filled.
		/// </summary>
		private ChildPanel[] ProblemPanels;
		/// <summary>
		/// Rolling panel of problem panels; it is created when the first problem is added and
		/// extended through AddChildPanel for each later new name.
		/// </summary>
		private RollingPanel rProblemPanel;

		//reference to mainForm
		private AVCalculator mainF;

		/// <summary>
		/// The six row lists are parallel: entry k of each belongs to field k of problem, and each
		/// control's Index is its position in its list, which holds because SetFields(ProblemDef)
		/// empties the lists before the rows are rebuilt.
		/// </summary>
		private ArrayList problemLabels = new ArrayList ();
		private ArrayList problemArrows = new ArrayList ();
		private ArrayList problemInputs = new ArrayList ();
		private ArrayList problemMeasures = new ArrayList ();
		private ArrayList problemMemoryButtons = new ArrayList ();
		private ArrayList problemMemoryArrowDown = new ArrayList ();

		/// <summary>
		/// Value box that keypad output is written to; it is set together with ActiveDisplayIndex
		/// in textBox_Click.
		/// </summary>
		private IndexLabelPanel displayBox;
		/// <summary>
		/// Problem whose fields are shown; field i backs row i of the lists above.
		/// </summary>
		private ProblemDef problem;
		/// <summary>
		/// Steps to the previous problem; it stays hidden until a second problem name has been
		/// added.
		/// </summary>
		private CustomButton ProblemDownArrow;

		/// <summary>
		/// rightValue is the operand being typed, leftValue the running result shown after an
		/// operator or '=', and memvalue the last right operand that operation used, which a
		/// repeated '=' reuses.
		/// </summary>
		private double rightValue = 0;
		private double leftValue = 0;
		private double memvalue = 0;
		/// <summary>
		/// newOperand is 1 right after an operation, so the next digit starts a new operand. It becomes 0
		/// once a digit has been typed, and operator buttons only compute when newOperand is 0.
		/// </summary>
		private int newOperand = 1;
		/// <summary>
		/// Pending operator: '0' for none, otherwise '+', '-', '*', '/', '^', '%' or '='.
		/// opValueRem keeps the last real operator so '=' can repeat it.
		/// </summary>
		private char opValue = '0';
		private char opValueRem = '0';
		/// <summary>
		/// Text of the active box while it is edited; AddDigit caps it at 9 characters.
		/// </summary>
		private StringBuilder currentEntry;

		int CalcState = -1; // -1 = not initialized; 0 = decimal; 1 = sexagesimal 

		protected System.Windows.Forms.MenuItem menuItem5;
		protected System.Windows.Forms.MenuItem menuItem6;

		private Font labelFont = new Font("Tahoma", 8, FontStyle.Regular);
		
		/// <summary>
		/// Angle unit for the trig keys; nothing in this class reassigns it, so the degree
		/// conversions are the ones used.
		/// </summary>
		private AngleUnits displayedUnits = AngleUnits.Degrees;

		/// <summary>
		/// Builds the keypad (panel6), the memory keys (panelmems) and the function-key pages. It
		/// then creates the empty problem arrays, the hidden previous-problem arrow and the Clear
		/// and Calc menu items. No problem rows exist until SetFields is called.
		/// </summary>
		public ProblemForm(AVCalculator mainForm) : base(mainForm)
		{
			this.mainF = mainForm;
			this.Text = "AVIA (E6-B)";
			// currentEntry must exist before any key handler runs, since every handler reads or
			// edits it.
			currentEntry = new StringBuilder();

			//slider with calculators
			button0 = new CustomButton("0", CustomButton.bg19x19, Color.Black);
			button1 = new CustomButton("1", CustomButton.bg19x19, Color.Black);
			button2 = new CustomButton("2", CustomButton.bg19x19, Color.Black);
			button3 = new CustomButton("3", CustomButton.bg19x19, Color.Black);
			button4 = new CustomButton("4", CustomButton.bg19x19, Color.Black);
			button5 = new CustomButton("5", CustomButton.bg19x19, Color.Black);
			button6 = new CustomButton("6", CustomButton.bg19x19, Color.Black);
			button7 = new CustomButton("7", CustomButton.bg19x19, Color.Black);
			button8 = new CustomButton("8", CustomButton.bg19x19, Color.Black);
			button9 = new CustomButton("9", CustomButton.bg19x19, Color.Black);
			buttonDot = new CustomButton(".", CustomButton.bg19x19, Color.Black);
			buttoneq = new CustomButton("=", CustomButton.bg69x39, Color.Black);
			buttondiv = new CustomButton("/", CustomButton.gbg19x19, Color.Black);
			buttonMul = new CustomButton("*", CustomButton.gbg19x19, Color.Black);
			buttonMin = new CustomButton("-", CustomButton.gbg19x19, Color.Black);
			buttonAdd = new CustomButton("+", CustomButton.gbg19x19, Color.Black);
			buttonClear = new CustomButton("C", CustomButton.rbg33x19, Color.Black);
			buttonSign = new CustomButton("", CustomButton.bgaddmin, Color.Black);
			buttonMP = new CustomButton("M+", CustomButton.bbg33x19, Color.Black);
			buttonRecall = new CustomButton("MR", CustomButton.bbg33x19, Color.Black);
			toolBar1 = new System.Windows.Forms.ToolBar();
			panel6 = new System.Windows.Forms.Panel();
			panelmems = new System.Windows.Forms.Panel();
			btnClearE = new CustomButton("CE", CustomButton.rbg33x19,Color.Black);
			btnBackspace = new CustomButton("", CustomButton.bgBackspace, Color.Black);

			// 
			// button0
			// 
			button0.Location = new System.Drawing.Point(1, 61);
			// Keypad keys sit on a 20-pixel grid of 19-pixel squares, with columns at x 1, 21, 41,
			// 61 and rows at y 1, 21, 41, 61: 7-8-9 on the top row, and 0, sign and dot on the
			// bottom row.
			button0.Size = new System.Drawing.Size(19, 19);
			button0.Click += new EventHandler(button0_Click);
			// 
			// button1
			// 
			button1.Location = new System.Drawing.Point(1, 41);
			button1.Size = new System.Drawing.Size(19, 19);
			button1.Click += new EventHandler(button1_Click);
			//
			// button2
			//
			button2.Location = new System.Drawing.Point(21, 41);
			button2.Size = new System.Drawing.Size(19, 19);
			button2.Click += new EventHandler(button2_Click);
			// 
			// button3
			// 
			button3.Location = new System.Drawing.Point(41, 41);
			button3.Size = new System.Drawing.Size(19, 19);
			button3.Click += new EventHandler(button3_Click);
			// 
			// button4
			// 
			button4.Location = new System.Drawing.Point(1, 21);
			button4.Size = new System.Drawing.Size(19, 19);
			button4.Click += new EventHandler(button4_Click);
			//
			// button5
			//
			button5.Location = new System.Drawing.Point(21, 21);
			button5.Size = new System.Drawing.Size(19, 19);
			button5.Click += new EventHandler(button5_Click);
			//
			// button6
			//
			button6.Location = new System.Drawing.Point(41, 21);
			button6.Size = new System.Drawing.Size(19, 19);
			button6.Click += new EventHandler(button6_Click);
			//
			// button7
			//
			button7.Location = new System.Drawing.Point(1, 1);
			button7.Size = new System.Drawing.Size(19, 19);
			button7.Click += new EventHandler(button7_Click);
			//
			// button8
			//
			button8.Location = new System.Drawing.Point(21, 1);
			button8.Size = new System.Drawing.Size(19, 19);
			button8.Click += new EventHandler(button8_Click);
			//
			// button9
			//
			button9.Location = new System.Drawing.Point(41, 1);
			button9.Size = new System.Drawing.Size(19, 19);
			button9.Click += new EventHandler(button9_Click);
			//
			// buttonDot
			//
			buttonDot.Location = new System.Drawing.Point(41, 61);
			buttonDot.Size = new System.Drawing.Size(19, 19);
			buttonDot.Click += new EventHandler(buttonDot_Click);
			//
			// buttoneq
			//
			buttoneq.Location = new System.Drawing.Point(81, 41);
			// '=' spans two rows and two columns (68 by 39) at the lower right of the keypad.
			buttoneq.Size = new System.Drawing.Size(68, 39);
			buttoneq.Click += new EventHandler(buttoneq_Click);
			//
			// buttondiv
			//
			buttondiv.Location = new System.Drawing.Point(61, 1);
			buttondiv.Size = new System.Drawing.Size(19, 19);
			buttondiv.Click += new EventHandler(buttondiv_Click);
			//
			// buttonMul
			//
			buttonMul.Location = new System.Drawing.Point(61, 21);
			buttonMul.Size = new System.Drawing.Size(19, 19);
			buttonMul.Click += new EventHandler(buttonMul_Click);
			//
			// buttonMin
			//
			buttonMin.Location = new System.Drawing.Point(61, 41);
			buttonMin.Size = new System.Drawing.Size(19, 19);
			buttonMin.Click += new EventHandler(buttonMin_Click);
			//
			// buttonAdd
			//
			buttonAdd.Location = new System.Drawing.Point(61, 61);
			buttonAdd.Size = new System.Drawing.Size(19, 19);
			buttonAdd.Click += new EventHandler(buttonAdd_Click);
			//
			// buttonClear
			//
			buttonClear.Location = new System.Drawing.Point(81, 21);
			buttonClear.Size = new System.Drawing.Size(33, 19);
			buttonClear.Click += new EventHandler(buttonClear_Click);
			//
			// buttonSign
			//
			buttonSign.Font = new System.Drawing.Font("Tahoma", 5.25F, System.Drawing.FontStyle.Regular);
			buttonSign.Location = new System.Drawing.Point(21, 61);
			buttonSign.Size = new System.Drawing.Size(19, 19);
			buttonSign.Click += new EventHandler(buttonSign_Click);
			//
			// panel6
			//
			panel6.Controls.Add(btnClearE);
			panel6.Controls.Add(buttonMin);
			panel6.Controls.Add(buttonMul);
			panel6.Controls.Add(buttoneq);
			panel6.Controls.Add(button9);
			panel6.Controls.Add(button8);
			panel6.Controls.Add(button7);
			panel6.Controls.Add(button6);
			panel6.Controls.Add(button3);
			panel6.Controls.Add(button1);
			panel6.Controls.Add(buttonAdd);
			panel6.Controls.Add(buttondiv);
			panel6.Controls.Add(buttonClear);
			panel6.Controls.Add(buttonSign);
			panel6.Controls.Add(button2);
			panel6.Controls.Add(button5);
			panel6.Controls.Add(buttonDot);
			panel6.Controls.Add(button4);
			panel6.Controls.Add(button0);
			panel6.Controls.Add(btnBackspace);
			// The keypad covers x 90 to 241 and y 187 to 269, beside the function-key rolling
			// panel that starts at x 1.
			panel6.Location = new System.Drawing.Point(90, 187);
			panel6.Size = new System.Drawing.Size(151, 82);
			panel6.BackColor = Color.White;
			//
			// btnClearE
			//
			btnClearE.Location = new System.Drawing.Point(116, 21);
			btnClearE.Size = new System.Drawing.Size(33, 19);
			btnClearE.Click += new EventHandler(btnClearE_Click);
			//
			// btnBackspace
			//
			btnBackspace.Font = new Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			btnBackspace.Location = new System.Drawing.Point(81, 1);
			btnBackspace.Size = new System.Drawing.Size(68, 19);
			btnBackspace.Click += new EventHandler(btnBackspace_Click);
			//
			// buttonMP
			//
			buttonMP.Location = new System.Drawing.Point(1, 1);
			buttonMP.Size = new System.Drawing.Size(33, 19);
			buttonMP.Click +=new EventHandler(buttonMP_Click);
			//
			// buttonRecall
			//
			buttonRecall.Location = new System.Drawing.Point(35, 1);
			buttonRecall.Size = new System.Drawing.Size(33, 19);
			buttonRecall.Click += new EventHandler(buttonRecall_Click);
			//
			// panelmems
			//
			panelmems.Controls.Add(buttonMP);
			panelmems.Controls.Add(buttonRecall);
			panelmems.Location = new System.Drawing.Point(22, 247);
			panelmems.Size = new System.Drawing.Size(83, 21);
			//
			// ProblemForm
			//
			Controls.Add(panel6);
			Controls.Add(panelmems);
			Controls.Add(toolBar1);
			// The device keeps the toolbar at the bottom, under the keypad, on a 240-wide screen.
			toolBar1.Dock = DockStyle.Bottom;
			// A height of 270 covers the problem area and the keypad below it, plus whatever
			// height the docked toolbar takes.
			ClientSize = new Size(248, 270 + toolBar1.Height);
			// Builds the function-key buttons; SetCalculator later enables, disables and slides
			// them, so they must exist before any box is clicked.
			LoadCalculator();

			// Parallel arrays of 20 slots each, filled from index 0 by AddPanelProblems.
			RollingProblems = new ProblemDef[20];
			ProblemPanels = new ChildPanel[20];
			pictureBox1 = new System.Windows.Forms.PictureBox();

			// At (218, 1) the arrow sits at the top right of the problem area; AddPanelProblems
			// shows it and brings it to the front once there are two problems.
			ProblemDownArrow = new CustomButton ("", CustomButton.bgdownarrow, Color.Black);
			ProblemDownArrow.Size = new System.Drawing.Size(21, 19);
			ProblemDownArrow.Location = new System.Drawing.Point(218, 1);
			Controls.Add(ProblemDownArrow);
			ProblemDownArrow.Visible = false;
			ProblemDownArrow.Click += new EventHandler(ProblemDownArrow_Click);

			menuItem5 = new System.Windows.Forms.MenuItem();
			// mainMenu1 comes from the base form. Clear empties every field of the shown problem,
			// and Calc opens the separate calculator.
			mainMenu1.MenuItems.Add(menuItem5);
			menuItem5.Text = "Clear";
			menuItem5.Click += new System.EventHandler(this.menuItem5_Click);

			menuItem6 = new System.Windows.Forms.MenuItem();
			mainMenu1.MenuItems.Add(menuItem6);
			menuItem6.Text = "Calc";
			menuItem6.Click += new System.EventHandler(this.menuItem6_Click);
		}

		/// <summary>
		/// Places panel at (x, y) with size w by h inside childPanel, and brings it in front of
		/// that panel's earlier children, such as the background picture.
		/// </summary>
		protected void AddResizeControlToPanel (Control panel, int x, int y, int w, int h, Control childPanel)
		{
			panel.Location = new System.Drawing.Point (x, y);
			panel.Size = new System.Drawing.Size (w, h);
			childPanel.Controls.Add(panel);
			panel.BringToFront();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		
		#region Set navigation parameters

		/// <summary>
		/// Shows problemDef. It resets the active row, carries LastComputed over from the problem
		/// shown so far and removes every row control of that problem from its panel. It then
		/// rebuilds through AddPanelProblems, and DisplayFieldValues(-1) fills and colors every
		/// box, since none is being edited.
		/// </summary>
		public override void SetFields(ProblemDef problemDef)
		{			
			//make sure current cursor is in the form to not show cursors
			Focus ();
			// No box is active on a new problem, so the keypad handlers, which check
			// ActiveDisplayIndex, do nothing until a box is clicked.
			ActiveDisplayIndex = -1;

			// On the first call there is no previous problem, so problemDef keeps its own
			// LastComputed.
			if (problem != null)
				problemDef.LastComputed = problem.LastComputed;
			problem = problemDef;

			// The rows sit on their problem's panel. Clearing the lists restarts the control indices
			// at 0 for the new problem's fields.
			foreach (Control label in problemLabels)
				label.Parent.Controls.Remove (label);
			problemLabels.Clear ();

			foreach (Control arrow in problemArrows)
				arrow.Parent.Controls.Remove (arrow);
			problemArrows.Clear ();

			// The boxes leave problemInputs before their panel: the box that has the focus is
			// validated as it goes, and OnValidating leaves a box of a replaced problem alone.
			ArrayList oldInputs = problemInputs;
			problemInputs = new ArrayList ();
			foreach (Control inputBox in oldInputs)
				inputBox.Parent.Controls.Remove (inputBox);

			foreach (Control measureBox in problemMeasures)
				measureBox.Parent.Controls.Remove (measureBox);
			problemMeasures.Clear ();

			foreach (Control memoryButton in problemMemoryButtons)
				memoryButton.Parent.Controls.Remove (memoryButton);
			problemMemoryButtons.Clear ();

			foreach (Control memoryArrow in problemMemoryArrowDown)
				memoryArrow.Parent.Controls.Remove (memoryArrow);
			problemMemoryArrowDown.Clear ();

			//fill in panels
			AddPanelProblems(problemDef);
			DisplayFieldValues (-1);
		}
		/// <summary>
		/// This method adds the children panels to rolling panel
		/// </summary>
		/// <param name="probl">problem defined</param>
		public void AddPanelProblems(ProblemDef probl)
		{
			// When exist becomes true, i is left at the index of the problem's existing panel and
			// is later passed to SlideActiveProblem.
			int i = 0;
			bool exist = false;

			// Panels are matched by Name only. A second definition with a known name reuses that
			// panel, and RollingProblems keeps the definition stored first.
			if(NProblems > 0) 
			{
				// is in panel ?
				for(i = 0; i < NProblems ; i++)
				{
					if(ProblemPanels[i].Name == probl.Name)
					{
						exist = true;
						break;
					}
				}
				if(exist == false) 
				{
					// A new name goes into the next free slot of both arrays before NProblems is
					// advanced, so the count always equals the number of filled slots.
					RollingProblems[NProblems] = probl;
					ProblemPanels[NProblems] = new ChildPanel(new Size (248, 188), new Point (0,0), probl.Name);
					// settings problem and show him
					SetFields(probl, ProblemPanels[NProblems]);
					NProblems++;
				}
				else
				{
					// settings problem and show him
					SetFields(probl, ProblemPanels[i]);
				}
			}
			else
			{
				RollingProblems[NProblems] = probl;
				ProblemPanels[NProblems] = new ChildPanel(new Size (248, 188), new Point (0,0), probl.Name);
				// settings problem and show him
				SetFields(probl, ProblemPanels[NProblems]);
				NProblems++;
			}
			
			// With one problem, the rolling panel is built around the array and its own button is
			// hidden. From two problems on, a new panel is appended or the existing one is slid
			// into view, and the down arrow appears.
			if(NProblems == 1) 
			{
				if(exist == false)
					rProblemPanel = new RollingPanel(new Size (248, 188), new Point (0,0), true, ProblemPanels, 94, NProblems);
				rProblemPanel.btnPanel.Visible = false;
				Controls.Add(rProblemPanel);
			}
			else
			{
				if(exist == false)
					rProblemPanel.AddChildPanel(ProblemPanels[NProblems - 1]);
				else
					rProblemPanel.SlideActiveProblem(i);

				ProblemDownArrow.Visible = true;
				// BringToFront keeps the arrow above the rolling panel, which was added to
				// Controls after it.
				ProblemDownArrow.BringToFront (); 
			}

			rProblemPanel.Refresh();
						
			//Calculatar Button
			btnCompute = new CustomButton ("Compute", CustomButton.bg69x19, Color.Black);
			// A Compute button is created and placed at (171, 167) through AddResizeControl on
			// every call, and wired to calcClick.
			AddResizeControl (btnCompute, 171, 167, 69, 19);
			btnCompute.Click += new EventHandler(calcClick);
			btnCompute.BringToFront ();  
		}
		

		/// <summary>
		/// Builds the rows for problemDef on childPanel: a new background picture with the
		/// problem's name and description drawn on it, then one row per field. Each control takes
		/// its index from its list's Count before the add, so the index equals the field's position
		/// because SetFields(ProblemDef) emptied the lists first.
		/// </summary>
		public void SetFields (ProblemDef problemDef, Control childPanel)
		{
			// A new picture is made on every call and sent to the back, so the rows added after it
			// stay visible.
			pictureBox1 = new System.Windows.Forms.PictureBox();
			this.AddResizeControlToPanel (pictureBox1, 0, 0, 248,187, childPanel);
			this.pictureBox1.Image = GetBmp("resource2");
			pictureBox1.SendToBack();
			Graphics g = Graphics.FromImage(pictureBox1.Image);
			Font font = new Font ("Times New Roman", 9.0f, FontStyle.Bold);
			SizeF fontSize;
			fontSize = g.MeasureString (problemDef.Name, font);
			Brush brush = new SolidBrush (Color.Black);
			// Both texts end at x 216; subtracting the measured height puts the bottom of the name
			// at y 16 and the bottom of the description at y 30.
			g.DrawString (problemDef.Name, font, brush, 216 - fontSize.Width, 16 - fontSize.Height);
			font = new Font ("Times New Roman", 8.0f, FontStyle.Bold);
			fontSize = g.MeasureString (problemDef.FullDescription, font);
			g.DrawString (problemDef.FullDescription, font, brush, 216 - fontSize.Width, 30 - fontSize.Height);
			g.Dispose ();
			problem = problemDef;

			if (problem != null && problem.Fields != null)
			{
				// Rows are 19 high and 21 apart from y 36, so row k spans 36 + 21k to 55 + 21k;
				// the seventh row (k = 6) ends at 181, inside the 188-high panel.
				int y = 36;
				int x = 2;

				foreach (FieldDef field in problem.Fields)
				{
					IndexLabelPanel label = new IndexLabelPanel (field.Name, problemLabels.Count, LabelPanel.ImageLbl);
					label.setColors (Color.Black);
					problemLabels.Add (label);
					// The label is 85 wide (x 2 to 87), so the row's arrow and memory arrow are
					// drawn over it.
					AddResizeControlToPanel (label, x, y, 85, 19, childPanel);

					//memory arrow down
					IndexedPictureBox memArrowDown = new IndexedPictureBox (problemMemoryArrowDown.Count);
					problemMemoryArrowDown.Add (memArrowDown);
					// The memory arrow sits on the label's top-left corner and stays hidden until
					// SetMemVisibility finds a compatible memory entry.
					AddResizeControlToPanel (memArrowDown, x + 1, y + 1, 12, 9, childPanel);
					memArrowDown.Image = GetBmp("resource3");
					// Click opens the memory menu; MouseDown and MouseUp swap between the pressed
					// and normal images.
					memArrowDown.Click += new EventHandler(MemArrowBox_Click);
					memArrowDown.MouseDown += new MouseEventHandler(MemArrowBox_MouseDown);
					memArrowDown.MouseUp += new MouseEventHandler(MemArrowBox_MouseUp);
					memArrowDown.Visible = false;

					//arrowdown
					IndexedPictureBox pictBox = new IndexedPictureBox (problemArrows.Count);
					problemArrows.Add (pictBox);
					pictBox.Size = new System.Drawing.Size (7, 9);
					// At x 77 this arrow lies over the right end of the label and points at the
					// value box at x 88; textBox_Click shows it only for the active row.
					pictBox.Location = new System.Drawing.Point (77, y + 5);
					pictBox.Image = GetBmp("resource1");
					pictBox.Visible = false;

					IndexLabelPanel textBox = new IndexLabelPanel ("", problemInputs.Count, LabelPanel.ImageDisplay, 1);
					textBox.setColors (field.pcolor);

					problemInputs.Add (textBox);
					textBox.Location = new System.Drawing.Point (88, y);
					textBox.Size = new System.Drawing.Size (74, 19);
					// Validating commits the text when the box loses focus; Click makes the row
					// active.
					textBox.Validating += new CancelEventHandler(OnValidating);
					textBox.Click += new EventHandler(textBox_Click);
					textBox.BackColor = Color.WhiteSmoke;
					
					IndexCustomButton measure = new IndexCustomButton(field.UnitName, problemMeasures.Count, CustomButton.bg56x19);
					problemMeasures.Add (measure);
					AddResizeControlToPanel (measure, 163, y, 56, 19, childPanel);
					
					// Click opens the unit menu for this row's field.
					measure.Click += new EventHandler(measurePanel_Click);
					
					IndexCustomButton memoryButton = new IndexCustomButton("M", problemMemoryButtons.Count, CustomButton.bbg19x19);
					problemMemoryButtons.Add (memoryButton);
					AddResizeControlToPanel (memoryButton, 220, y, 19, 19, childPanel);
					// Click stores this field's Unit in mem, with its value, so other rows can
					// recall it.
					memoryButton.Click += new EventHandler(MemoryButton_Click);
					
					y += 21;
					
					// The arrow and value box are added directly, and the arrow is brought to the
					// front last, so it draws above the label it overlaps.
					childPanel.Controls.Add(pictBox); //displays arrow
					childPanel.Controls.Add(textBox);
					textBox.BringToFront();
					pictBox.BringToFront();
				}
				// Shows the memory arrows of rows whose unit matches an entry already held in mem.
				SetMemVisibility ();
			}

		}
		
		/// <summary>
		/// Create the problem panel with current settings and
		/// call method to do calculations 
		/// </summary>
		/// <param name="sender">Calc button send this</param>
		/// <param name="e">handler</param>
		private void calcClick (object sender, EventArgs e)
		{
			// The active row's arrow is hidden here because ActiveDisplayIndex is cleared below
			// and the arrow could no longer be found.
			if (ActiveDisplayIndex != -1)
			{
				IndexedPictureBox arrow = (IndexedPictureBox)problemArrows[ActiveDisplayIndex];
				arrow.Visible = false;
				arrow.Refresh ();
			}

			// Focus is taken off the value box before Compute commits the active box's text.
			Focus ();
			Compute (null);				
			ActiveDisplayIndex = -1;
			displayBox = null;
			// With the entry and displayBox dropped, the keypad does nothing until another box is
			// clicked.
			currentEntry = new StringBuilder();
		}

		#endregion


		#region Fill in panel fields and grey or black

		/// <summary>
		/// method to fill fields in panel
		/// </summary>
		private void DisplayFieldValues (int idx)
		{
			// Rewrites every box from its field's display value. idx names the box being edited,
			// whose color and unit label are left alone; -1 restyles all of them. Calculated
			// fields show green and entered ones black.
			for (int i = 0; i < problemInputs.Count; ++i)
			{
				IndexLabelPanel textBox = (IndexLabelPanel)problemInputs[i];


				textBox.Text = problem.Fields[i].GetDisplayValue();
				if (i != idx) //if the user does not type in this box, grey or black
				{				
					if (problem.Fields[i].Calculated)
						textBox.setColors(Color.Green);
					else
						textBox.setColors(Color.Black);
					CustomButton measure = (CustomButton)problemMeasures[i];
					measure.SetText ( problem.Fields[i].UnitName);
				}
			} //for i
		}
		#endregion

		#region Event Handlers

		
		
		/// <summary>
		/// This method lets the user change the unit of measure
		/// It can also enable or disable the calculator based on 
		/// problem.Fields[ActiveDisplayIndex].UnitName == "HMS"
		/// </summary>
		/// <param name="sender">who call this method</param>
		/// <param name="e">Events args associated</param>
		public void measurePanel_Click(object sender, EventArgs e)
		{	
			// Opens a menu of the clicked field's units. A pending edit in the active box is
			// committed first, but only when its text differs from the field's display value, so
			// the unit change applies to the typed number.
			IndexCustomButton box = (IndexCustomButton)sender;
			ContextMenu menu = new ContextMenu();

			if (ActiveDisplayIndex != -1 && problem.Fields[ActiveDisplayIndex].GetDisplayValue() != displayBox.Text)
			{
				Compute (null);
			}
			for(int i=0; i < problem.Fields[box.Index].GetUnitCount(); ++i)
			{
				IndexedMenuItem item = new IndexedMenuItem (i);
				item.Text = problem.Fields[box.Index].Unit.GetFullUnitName(i);
				// The field's handler was attached first, so it runs first; the form's
				// OnChangeMeasure then sees the new unit and redraws.
				item.Click += new EventHandler(problem.Fields[box.Index].OnChangeMeasure);
				item.Click += new EventHandler(OnChangeMeasure);
				menu.MenuItems.Add(item);
			}
			menu.Show (box, new Point(0,0));
		}
		
		public void OnChangeMeasure(object sender, EventArgs e)
		{
			// Only the active field's unit decides the keypad mode: "HMS" selects time entry
			// (CalcState 1), anything else decimal (CalcState 0). SetCalculator runs only when the
			// mode changes or on first use (-1).
			if (ActiveDisplayIndex != -1)
			{
				if (problem.Fields[ActiveDisplayIndex].UnitName == "HMS")
				{
					if (CalcState == -1 || CalcState == 0)
						SetCalculator(false);
					CalcState = 1;
				}
				else
				{
					if (CalcState == -1 || CalcState == 1)
						SetCalculator(true);
					CalcState = 0;
				}
			}
			DisplayFieldValues (-1);
		} //OnChangeMeasure

		public void OnChangeValueMem (object sender, EventArgs e)
		{
			// Handles a pick from the memory menu. currentField was set by MemArrowBox_Click, and
			// the item's Index is the entry's position in mem, so the field takes that entry's
			// Unit and the problem recomputes from it.
			IndexedMenuItem menuItem = (IndexedMenuItem)sender;
			
			problem.Fields[currentField].Unit = mem.GetUnit(menuItem.Index);
			try
			{
				problem.UpdateFields(currentField);
			}
			catch (ApplicationException ex)
			{
				MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
			}
			DisplayFieldValues (-1);
		}
		private void menuItem5_Click(object sender, System.EventArgs e)
		{
			// problemArrows holds one entry per field, so this loop clears every field of the
			// shown problem.
			for (int i = 0; i < problemArrows.Count; ++i)
			{
				problem.Fields[i].Clear();
			}
			if (ActiveDisplayIndex != -1)
			{
				IndexedPictureBox arrow = (IndexedPictureBox)problemArrows[ActiveDisplayIndex];
				arrow.Visible = false;
				arrow.Refresh ();
			}
			ActiveDisplayIndex = -1;
			displayBox = null;
			currentEntry = new StringBuilder();

			DisplayFieldValues(-1);
		}
		/// <summary>
		/// Opens the standard calculator. It is made once and only hidden when closed, so its
		/// memory list stays.
		/// </summary>
		private void menuItem6_Click(object sender, System.EventArgs e)
		{
			if (calculator == null)
				calculator = new StandardCalc();
			calculator.ShowCalc(this);
		}
		private void OnValidating(object sender, CancelEventArgs e)
		{			
			// Commits a box's text when it loses focus; setting e.Cancel keeps the focus on the
			// box until the text is corrected.
			IndexLabelPanel box = (IndexLabelPanel)sender;
			// A box of a problem already replaced can lose the focus late; its Index is not a
			// field of the problem shown now.
			if (!problemInputs.Contains(box))
				return;

			// Text still being typed, such as "-" or anything ending in "-", "." or ":", is left
			// unparsed, so leaving a half-typed box does not raise a format error.
			if (box.Text != "-" && !box.Text.EndsWith("-") && 
				!box.Text.EndsWith(".") && !box.Text.EndsWith(":"))
			{
				try
				{
					problem.Fields[box.Index].SetDisplayVal (box.Text);
				}
				catch (FormatException)
				{
					e.Cancel = true;
					ShowErrorMessageBox("Please enter a number");
					return; 
				}
				catch (OverflowException)
				{
					e.Cancel = true;
					ShowErrorMessageBox("Overflow");
				}
				catch (ApplicationException ex)
				{
					ShowErrorMessageBox(ex.Message);
					e.Cancel = true;
					return;
				}
				
				try
				{
					// UpdateFields recomputes the other fields from the one just entered; on
					// failure the message is shown and the box keeps the focus.
					problem.UpdateFields(box.Index);
				}
				catch (ApplicationException ex)
				{
					ShowErrorMessageBox(ex.Message);
					e.Cancel = true;
				}

				// Passing box.Index refreshes the other boxes while leaving this box's color and
				// unit label as they are.
				DisplayFieldValues (box.Index);
			}//if not . or -
		}

		private void Compute(System.ComponentModel.CancelEventArgs e)
		{
			// Performs the same commit as OnValidating, but for the active box and with no focus
			// change to cancel, so errors are only reported.
			if (ActiveDisplayIndex != -1)
			{
				IndexLabelPanel box = (IndexLabelPanel)problemInputs[ActiveDisplayIndex];
					if (box.Text != "-" && !box.Text.EndsWith("-") && 
						!box.Text.EndsWith(".") && !box.Text.EndsWith(":"))
					{
						try
						{
							problem.Fields[box.Index].SetDisplayVal (box.Text);
						}
						catch (FormatException)
						{
							ShowErrorMessageBox("Please enter a number");
							return;
						}
						catch (OverflowException)
						{
							ShowErrorMessageBox("Overflow");
						}
						catch (ApplicationException ex)
						{
							ShowErrorMessageBox(ex.Message);
							return;
						}
				
						try
						{
							problem.UpdateFields(box.Index);
						}
						catch (ApplicationException ex)
						{
							ShowErrorMessageBox(ex.Message);
						}

						DisplayFieldValues (box.Index);
					}//if not . or -
			}
		}

		private void ShowErrorMessageBox(string mess)
		{
			MessageBox.Show (mess, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
		}

		/// <summary>
		/// Field whose memory menu is open; it is set in MemArrowBox_Click and read by
		/// OnChangeValueMem.
		/// </summary>
		private int currentField;

		private void MemArrowBox_Click(object sender, EventArgs e)
		{
			// Lists only the memory entries whose unit is Compatible with this field's unit. Each
			// item's Index is the entry's position in mem, not its position in the menu.
			IndexedPictureBox box = (IndexedPictureBox)sender;
			ContextMenu menu = new ContextMenu ();

			for (int i = 0; i < mem.Count; ++i)
			{
				if (mem.GetUnit(i).Compatible(problem.Fields[box.Index].Unit))
				{
					IndexedMenuItem item = new IndexedMenuItem (i);
					item.Text = mem.GetMem(i);
					item.Click += new EventHandler(OnChangeValueMem);
					menu.MenuItems.Add(item);
				}
			}

			// Stored before the menu opens, so that OnChangeValueMem knows which field a pick
			// applies to.
			this.currentField = box.Index;
			menu.Show (box, new Point(0,0));
		}

		private void MemoryButton_Click(object sender, EventArgs e)
		{
			// Stores this row's field Unit in mem; SetMemVisibility then reveals the memory arrow
			// of every row compatible with it, this one included.
			IndexCustomButton button = (IndexCustomButton)sender;
			mem.Add(problem.Fields[button.Index].Unit);
			SetMemVisibility();
		}

		private void SetMemVisibility()
		{
			// For each row, the arrow is shown as soon as one compatible entry is found. Rows with
			// none keep their current visibility, since this method only ever sets arrows visible.
			if (mem.Count > 0)
			{
				for (int i = 0; i < problemMemoryArrowDown.Count; ++i)
				{
					IndexedPictureBox arrow = (IndexedPictureBox)problemMemoryArrowDown[i];

					for (int j = 0; j < mem.Count; ++j)
					{
						if (mem.GetUnit(j).Compatible(problem.Fields[arrow.Index].Unit))
						{
							arrow.Visible = true;
							arrow.Refresh ();
							break;
						}
					}
				} //for
			}
		}

		/// <summary>
		/// Loads a bitmap by resource name from the resources stored under ProblemFormBase in this
		/// assembly, building a new ResourceManager on each call.
		/// </summary>
		private static Bitmap GetBmp(string name)
		{
			System.Resources.ResourceManager rm = new ResourceManager("aviaE6B.ProblemFormBase", System.Reflection.Assembly.GetExecutingAssembly());
			return (Bitmap)rm.GetObject(name);
		}

		#endregion

		#region Navigation methods

		private void ProblemDownArrow_Click (object sender, EventArgs e)
		{
			// Shows the problem before the active one, wrapping to the last: with three problems
			// and position 0 active, RollingProblems[2] is shown. SetFields then finds that panel
			// by name and slides to it.
			if (this.rProblemPanel.ActiveProblem > 0)
				SetFields(RollingProblems[(rProblemPanel.ActiveProblem - 1)]);
			else
				SetFields(RollingProblems[rProblemPanel.TotalChilds - 1]);
		}

		private void textBox_Click(object sender, EventArgs e)
		{
			// Makes the clicked box active. Clicking the box that is already active does nothing,
			// so a typed entry is not reloaded.
			IndexLabelPanel box = (IndexLabelPanel)sender;
			
			if (ActiveDisplayIndex != box.Index)
			{
				if (ActiveDisplayIndex != -1) //some box had the arrow running
				{	
					// The previous box is committed only if its text no longer matches its field's
					// display value.
					if (problem.Fields[ActiveDisplayIndex].GetDisplayValue() != displayBox.Text)
					{
						Compute (null);
					}
					IndexedPictureBox previous = (IndexedPictureBox)problemArrows[ActiveDisplayIndex];
					previous.Visible = false;
					previous.Refresh ();
				}
			
				IndexedPictureBox arrow = (IndexedPictureBox)problemArrows[box.Index];
				arrow.Visible = true;
				arrow.Refresh (); 
				ActiveDisplayIndex = box.Index;
				displayBox = box;
				currentEntry = new StringBuilder(); //reset the variable
				// An "HMS" field switches the keypad to time entry; SetCalculator is called only
				// when the mode actually changes.
				if (problem.Fields[box.Index].UnitName == "HMS")
				{
					if (CalcState == -1 || CalcState == 0)
						SetCalculator(false);
					CalcState = 1;
				}
				else
				{
					if (CalcState == -1 || CalcState == 1)
						SetCalculator(true);
					CalcState = 0;
				}
				// ChangeBox reads displayBox and currentEntry, so it must come after both are set
				// above.
				ChangeBox ();
			}
		}

		#endregion	

		#region Calculator computing methods

		/// <summary>
		/// Each function page is a 50 by 60 ChildPanel at (5, 130), with its keys on a 20-pixel
		/// grid. The first page holds sqrt, 1/x and ':', the second x², x³, x^y, e^x, Ln and %, and
		/// the third the six trig keys.
		/// </summary>
		private void LoadCalculator()
		{
			//level one of calculator
			cpanels = new ChildPanel[4];
			cpanels[0] = new ChildPanel (new Size (50, 60), new Point (5 , 130), "2");
			cpanels[0].BackColor = Color.White;
			this.pictureBox2 = new System.Windows.Forms.PictureBox();
			this.pictureBox2.Location = new Point(0, 0);
			this.pictureBox2.Size = new System.Drawing.Size(70, 60);
			cpanels[0].Controls.Add(pictureBox2);
			this.pictureBox2.Image = GetBmp("resource5");
			pictureBox2.SendToBack();
			btn1perx = new CustomButton ("", CustomButton.bg1x, Color.Black);
			btnSqrt = new CustomButton("", CustomButton.bgsqrt, Color.Black);
			btn2points = new CustomButton (":", CustomButton.bg19x19, Color.Black);

			btn2points.Location = new System.Drawing.Point(70, 40);
			btn2points.Size = new System.Drawing.Size(19, 19);
			btn2points.Click += new EventHandler(btn2points_Click);
			btn1perx.Location = new System.Drawing.Point (70, 20);
			btn1perx.Size = new System.Drawing.Size (19, 19);
			btn1perx.Click += new EventHandler(btn1perx_Click);
			btnSqrt.Location = new System.Drawing.Point(70, 0);
			btnSqrt.Size = new System.Drawing.Size(19, 19);
			btnSqrt.Click += new EventHandler(btnSqrt_Click);

			cpanels[0].Controls.Add(btn2points);
			cpanels[0].Controls.Add(btn1perx);
			cpanels[0].Controls.Add(btnSqrt);

			//level 2 of calculator
			cpanels[1] = new ChildPanel (new Size (50, 60), new Point (5 , 130), "1");
			cpanels[1].BackColor = Color.White;
			btnx2 = new CustomButton ("", CustomButton.bgx2, Color.Black);
			btnxy = new CustomButton ("", CustomButton.bgxy, Color.Black);
			btnex = new CustomButton ("", CustomButton.bgex, Color.Black);
			btnx3 = new CustomButton ("", CustomButton.bgx3, Color.Black);
			btnLn = new CustomButton ("Ln", CustomButton.bg44x19, Color.Black);
			btnPercent = new CustomButton ("%", CustomButton.bg44x19, Color.Black);

			btnx2.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnx2.Location = new System.Drawing.Point(0, 0);
			btnx2.Size = new System.Drawing.Size(44, 19);
			btnx2.Click += new EventHandler(btnx2_Click);
			btnx3.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnx3.Location = new System.Drawing.Point(0, 20);
			btnx3.Size = new System.Drawing.Size(44, 19);
			btnx3.Click += new EventHandler(btnx3_Click);
			btnxy.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnxy.Location = new System.Drawing.Point(0, 40);
			btnxy.Size = new System.Drawing.Size(44, 19);
			btnxy.Click += new EventHandler(btnxy_Click);
			btnex.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnex.Location = new System.Drawing.Point(45, 0);
			btnex.Size = new System.Drawing.Size(44, 19);
			btnex.Click += new EventHandler(btnex_Click);
			btnLn.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnLn.Location = new System.Drawing.Point(45, 20);
			btnLn.Size = new System.Drawing.Size(44, 19);
			btnLn.Click += new EventHandler(btnLn_Click);
			btnPercent.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnPercent.Location = new System.Drawing.Point(45, 40);
			btnPercent.Size = new System.Drawing.Size(44, 19);
			btnPercent.Click += new EventHandler(btnPercent_Click);
			cpanels[1].Controls.Add(btnPercent);
			cpanels[1].Controls.Add(btnLn);
			cpanels[1].Controls.Add(btnx3);
			cpanels[1].Controls.Add(btnex);
			cpanels[1].Controls.Add(btnxy);
			cpanels[1].Controls.Add(btnx2);
			
			// LEVEL 3
			cpanels[2] = new ChildPanel (new Size (50, 60), new Point (5 , 130), "0");
			cpanels[2].BackColor = Color.White;
			btnSin = new CustomButton ("sin", CustomButton.bg40x19, Color.Black);
			btnASin = new CustomButton ("asin", CustomButton.bg48x19, Color.Black);
			btnACos = new CustomButton ("acos", CustomButton.bg48x19, Color.Black);
			btnCos = new CustomButton ("cos", CustomButton.bg40x19, Color.Black);
			btnATan = new CustomButton ("atan", CustomButton.bg48x19, Color.Black);
			btnTan = new CustomButton ("tan", CustomButton.bg40x19, Color.Black);

			btnSin.Location = new System.Drawing.Point(0, 0);
			btnSin.Size = new System.Drawing.Size(40, 19);
			btnSin.Click += new EventHandler(btnSin_Click);
			btnASin.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnASin.Location = new System.Drawing.Point(41, 0);
			btnASin.Size = new System.Drawing.Size(48, 19);
			btnASin.Click += new EventHandler(btnASin_Click);
			btnACos.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnACos.Location = new System.Drawing.Point(41, 20);
			btnACos.Size = new System.Drawing.Size(48, 19);
			btnACos.Click += new EventHandler(btnACos_Click);
			btnCos.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnCos.Location = new System.Drawing.Point(0, 20);
			btnCos.Size = new System.Drawing.Size(40, 19);
			btnCos.Click += new EventHandler(btnCos_Click);
			btnATan.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnATan.Location = new System.Drawing.Point(41, 40);
			btnATan.Size = new System.Drawing.Size(48, 19);
			btnATan.Click += new EventHandler(btnATan_Click);
			btnTan.Font = new Font("Tahoma", 9F, FontStyle.Regular);
			btnTan.Location = new System.Drawing.Point(0, 40);
			btnTan.Size = new System.Drawing.Size(40, 19);
			btnTan.Click += new EventHandler(btnTan_Click);
			cpanels[2].Controls.Add(btnATan);
			cpanels[2].Controls.Add(btnTan);
			cpanels[2].Controls.Add(btnACos);
			cpanels[2].Controls.Add(btnCos);
			cpanels[2].Controls.Add(btnASin);
			cpanels[2].Controls.Add(btnSin);

			//calculadora
			rPanel = new RollingPanel (new Size (90, 80), new Point(1, 188), true, cpanels, 10, 3);
			Controls.Add(rPanel);
		}

		/// <summary>
		/// Appends c to the active box's entry and shows it. In decimal mode each new text is
		/// parsed into rightValue, and a character that makes it unparsable is dropped, so a second
		/// separator after "1.2" leaves "1.2". In time mode the text is only appended, and it is
		/// parsed when committed.
		/// </summary>
		private void AddDigit(char c)
		{
			// Like every keypad handler, this does nothing until textBox_Click has made a box
			// active.
			if (ActiveDisplayIndex != -1)
			{
                // Entries stop at 9 characters, the same width FormatDisplay keeps results to.
                if(currentEntry.Length >= 9) return;
				if (CalcState == 0)
				{					
					// The first digit typed after an operator replaces the shown result and starts
					// a new operand.
					if (opValue != '0' && newOperand == 1)
					{
						newOperand = 0;
						currentEntry.Remove(0, currentEntry.Length);
					}
					// A lone "0" is replaced by the next digit, so 0 then 5 gives "5", while 0
					// then the separator gives "0.".
					if (c != CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToCharArray()[0] 
						&& currentEntry.ToString() == "0")
					{
						currentEntry.Remove(0, currentEntry.Length);
					}
					// A separator that starts an operand gets its leading zero, so ".5" is "0.5".
					if (currentEntry.Length == 0 && c == CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToCharArray()[0])
						currentEntry.Append('0');
					currentEntry.Append(c);
					try
					{
						rightValue = Convert.ToDouble(currentEntry.ToString());
					}
					catch
					{
						currentEntry.Remove(currentEntry.Length - 1, 1);
	
					}
				}
				else
				{
					newOperand = 0;
					currentEntry.Append(c);
				}
				this.displayBox.Text = currentEntry.ToString();
			}
		}

		private void button0_Click(object sender, System.EventArgs e)
		{
			this.AddDigit('0');
		}

		private void button1_Click(object sender, System.EventArgs e) 
		{
			this.AddDigit('1');
		}

		private void button2_Click(object sender, System.EventArgs e)
		{
			this.AddDigit('2');
		}

		private void button3_Click(object sender, System.EventArgs e)
		{
			this.AddDigit('3');
		}

		private void button4_Click(object sender, System.EventArgs e)
		{
			this.AddDigit('4');
		}

		private void button5_Click(object sender, System.EventArgs e)
		{
			this.AddDigit('5');
		}

		private void button6_Click(object sender, System.EventArgs e)
		{
			this.AddDigit('6');
		}

		private void button7_Click(object sender, System.EventArgs e)
		{
			this.AddDigit('7');
		}

		private void button8_Click(object sender, System.EventArgs e)
		{
			this.AddDigit('8');
		}

		private void button9_Click(object sender, System.EventArgs e)
		{
			this.AddDigit('9');
		}

		private void buttonDot_Click(object sender, System.EventArgs e)
		{
			this.AddDigit(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToCharArray()[0]);
		}
		private void btn2points_Click(object sender, System.EventArgs e)
		{
			this.AddDigit(':');
		}

		/// <summary>
		/// Keeps a result within 9 characters. The integer width is the length of floor(val) as
		/// text, sign included, and a fraction is rounded to the places left after the integer part
		/// and the separator. For example, 12.3456789012 has width 2, is rounded to 9 - 2 - 1 = 6
		/// places and gives 12.345679. With a width of 9, a fraction is rounded to a whole number.
		/// </summary>
		private double FormatDisplay (double val)
		{
			int vInt = (int)Math.Floor(val);
			string text = vInt.ToString();
			int nintegers = text.Length;
			int ndecimals;
			double fraction;
			if((val - Math.Floor(val)) != 0)
			{
				fraction = val - Math.Floor(val);
				text = fraction.ToString();
				ndecimals = text.Length - 1;
			}
			else
				ndecimals = 0;

			// Past 9 integer characters, a message chosen by the sign is shown, the calculator
			// operands and memvalue are zeroed, and 0 is returned.
			if(nintegers > 9) 
			{
				if(val > 0)
					MessageBox.Show("Parameter value too big!", "Error!");
				else 
					MessageBox.Show("Parameter value too small!", "Error!");
				leftValue = 0;
				rightValue = 0;
				memvalue = 0;
				return 0;
			}
			else if(ndecimals != 0)
			{
				if(nintegers == 9)
					val = Math.Round(val);
				else 
					val = Math.Round(val, (9 - nintegers) - 1);
			}

			return val;
		}
		/// <summary>
		/// Evaluates the pending operation and shows the result. After a typed operand, the
		/// operator is remembered in opValueRem, and pressing = again repeats it with the last
		/// right operand kept in memvalue: 5 + 3 = shows 8, and a second = computes 8 + 3 = 11.
		/// </summary>
		private void buttoneq_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (newOperand == 0)
			{
                // First compute
				if (opValue != '=')
					opValueRem = opValue;

				leftValue = operation (opValue);
			}
			else
			{
				// opValueRem equals the pending operator only when that operator was already
				// completed by an earlier = with nothing typed since; memvalue, when non-zero,
				// then supplies the right operand.
				if (opValueRem == opValue)
				{
					if (memvalue != 0)
					{
						rightValue = memvalue;
						leftValue = operation(opValue);
					}
					else
						leftValue = operation(opValue);
				}
				else
				{
					// An operator with no operand after it uses the shown value as both operands,
					// so 2 + = gives 4.
					if (opValue != '=')
					{
						opValueRem = opValue;	
						rightValue = leftValue;
					}
					else
						rightValue = memvalue;
					leftValue = operation(opValue);
				}
			}
			// FormatDisplay rounds the result, which then becomes the entry; opValue '=' marks
			// that the shown number is held in leftValue.
			currentEntry.Remove(0, currentEntry.Length);
			leftValue = FormatDisplay(leftValue);
			currentEntry.Append(leftValue.ToString());

			opValue = '=';
			this.displayBox.Text = currentEntry.ToString();
		}

		/// <summary>
		/// Removes the last character and parses the entry again into the operand it shows:
		/// leftValue after =, rightValue otherwise. An empty entry sets that operand to 0.
		/// </summary>
		private void btnBackspace_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
				currentEntry.Remove(currentEntry.Length - 1, 1);
			try
			{
				if (currentEntry.Length > 0)
				{
					if (opValue == '=')
						leftValue = Convert.ToDouble(currentEntry.ToString());
					else
						rightValue = Convert.ToDouble(currentEntry.ToString());
				}
				else
				{
					if (opValue == '=')
						leftValue = 0;
					else
						rightValue = 0;
				}
			}
			catch
			{
				// Time text is parsed only when committed, so it keeps its remainder. Otherwise a
				// remainder that cannot be parsed also loses its last character. For example,
				// "-5" becomes "-", which fails to parse and becomes "", an operand of 0.
				if (CalcState == 0)
				{
					currentEntry.Remove(currentEntry.Length - 1, 1);
					if (currentEntry.Length == 0 && opValue == '=')
						leftValue = 0;
					else if (currentEntry.Length == 0)
						rightValue = 0;
				}
			}
			this.displayBox.Text = currentEntry.ToString();
		}

		/// <summary>
		/// Empties the entry and zeroes only the operand it shows, keeping the pending operator and
		/// the other operand.
		/// </summary>
		private void btnClearE_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
				currentEntry.Remove(0, currentEntry.Length);
			try
			{
				if (currentEntry.Length > 0)
				{
					if (opValue == '=')
						leftValue = Convert.ToDouble(currentEntry.ToString());
					else
						rightValue = Convert.ToDouble(currentEntry.ToString());
				}
				else
				{
					if (opValue == '=')
						leftValue = 0;
					else
						rightValue = 0;
				}
			}
			catch
			{
				currentEntry.Remove(0, currentEntry.Length);
			}
			this.displayBox.Text = currentEntry.ToString();
		}

		/// <summary>
		/// Resets the whole calculation (both operands, the pending and remembered operators, and
		/// newOperand), but leaves memvalue and the field's stored value as they are.
		/// </summary>
		private void buttonClear_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			currentEntry.Remove(0, currentEntry.Length);
			rightValue = 0;
			leftValue = 0;
			opValue = '0';
			newOperand = 1;
			opValueRem = '0';
			this.displayBox.Text = currentEntry.ToString();
		}

		/// <summary>
		/// Starts a calculation from the active box's text. currentEntry was emptied just before,
		/// so it now holds exactly that text, and in decimal mode its value becomes rightValue. The
		/// rest of the calculator state is reset, and digits typed next append to the shown value.
		/// </summary>
		private void ChangeBox ()
		{
			currentEntry.Append(displayBox.Text);
			if( CalcState == 0)
			{
				if(currentEntry.Length > 0)
					rightValue = Convert.ToDouble(currentEntry.ToString());
				else
					rightValue = 0; 
			}
			leftValue = 0;
			memvalue = 0;
			opValue = '0';
			newOperand = 1;
			opValueRem = '0';
		}

		/// <summary>
		/// Toggles the sign of the shown number. When rightValue is 0, the shown number is treated
		/// as leftValue, so only the text and leftValue change. Otherwise rightValue is negated and
		/// the entry gains or loses its leading minus: "7" becomes "-7" with rightValue -7.
		/// </summary>
		private void buttonSign_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (rightValue == 0)
			{
				if (currentEntry.Length > 0)
				{
					// A negative entry loses its first character, the minus sign, and any other
					// entry gains one.
					if (Convert.ToDouble(currentEntry.ToString()) < 0)
						currentEntry.Remove(0, 1);
					else
						currentEntry.Insert(0, "-");
					this.displayBox.Text = currentEntry.ToString();
					leftValue = Convert.ToDouble(currentEntry.ToString());
				}
			}
			else
			{
				rightValue = (-1) * rightValue;
				if (currentEntry.Length > 0)
				{
					if (rightValue > 0)
						currentEntry.Remove(0, 1);
					else
						currentEntry.Insert(0, "-");
					// The box shows rightValue as formatted by ToString, not the edited entry.
					this.displayBox.Text = rightValue.ToString();
				}
			}
		}

		/// <summary>
		/// Pattern shared with the -, * and / keys. The first operator moves the typed operand into
		/// leftValue, and the same operator again computes only if an operand was typed since, so
		/// repeated presses do not repeat the sum. A different pending operator is evaluated first,
		/// except after =, where the shown result simply becomes the left operand.
		/// </summary>
		private void buttonAdd_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (opValue == '0')
			{
				leftValue = rightValue;
				memvalue = rightValue;
				rightValue = 0;
			}
			else if (opValue == '+')
			{
				if (newOperand == 0)
				{
					leftValue = operation (opValue);
					rightValue = 0;
				}
			}
			else
			{
				// With a pending * or / and a right operand of 0, 1 is used instead, so 4 *
				// followed by + leaves 4.
				if (opValue == '/' || opValue == '*')
					if (rightValue == 0)
						rightValue = 1;

				// A pending ^ with no operand typed since is evaluated with exponent 0.
				if (opValue == '^')
					if (newOperand == 1)
						rightValue = 0;


				if (opValue != '=')
					leftValue = operation (opValue);

			}
			// FormatDisplay limits the result, which is then shown, and this key becomes the
			// pending operator.
			currentEntry.Remove(0, currentEntry.Length);
			leftValue = FormatDisplay (leftValue);
			currentEntry.Append(leftValue.ToString());

			opValue = '+';
			this.displayBox.Text = currentEntry.ToString();
		}

		/// <summary>
		/// Same flow as buttonAdd, with '-' as the operator.
		/// </summary>
		private void buttonMin_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (opValue == '0')
			{
				leftValue = rightValue;
				memvalue = rightValue;
				rightValue = 0;
			}
			else if (opValue == '-')
			{
				if (newOperand == 0)
				{
					leftValue = operation (opValue);
					rightValue = 0;
				}		
			}
			else
			{
				if (opValue == '/' || opValue == '*')
					if (rightValue == 0)
						rightValue = 1;
				
				if (opValue == '^')
					if (newOperand == 1)
						rightValue = 0;


				if (opValue != '=')
					leftValue = operation (opValue);

			}
			currentEntry.Remove(0, currentEntry.Length);
			leftValue = FormatDisplay (leftValue);
			currentEntry.Append(leftValue.ToString());

			opValue = '-';
			this.displayBox.Text = currentEntry.ToString();
		}

		/// <summary>
		/// Same flow as buttonAdd; only a pending / gets the 0-to-1 substitution here, since a
		/// pending * is handled by its own branch.
		/// </summary>
		private void buttonMul_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (opValue == '0')
			{
				leftValue = rightValue;
				memvalue = rightValue;
				rightValue = 0;
			}
			else if (opValue == '*')
			{
				if (newOperand == 0)
				{
					leftValue = operation (opValue);
					rightValue = 0;
				}		
			}
			else
			{
				if (opValue == '/')
					if (rightValue == 0)
						rightValue = 1;

				if (opValue == '^')
					if (newOperand == 1)
						rightValue = 0;


				if (opValue != '=')
					leftValue = operation (opValue);

			}
			currentEntry.Remove(0, currentEntry.Length);
			leftValue = FormatDisplay (leftValue);
			currentEntry.Append(leftValue.ToString());

			opValue = '*';
			this.displayBox.Text = currentEntry.ToString();
		}

		/// <summary>
		/// Same flow as buttonAdd, with a pending * getting the 0-to-1 substitution.
		/// </summary>
		private void buttondiv_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (opValue == '0')
			{
				leftValue = rightValue;
				memvalue = rightValue;
				rightValue = 0;
			}
			else if (opValue == '/')
			{
				if (newOperand == 0)
				{
					leftValue = operation (opValue);
					rightValue = 0;
				}		
			}
			else
			{
				if (opValue == '*')
					if (rightValue == 0)
						rightValue = 1;

				if (opValue == '^')
					if (newOperand == 1)
						rightValue = 0;


				if (opValue != '=')
					leftValue = operation (opValue);

			}
			currentEntry.Remove(0, currentEntry.Length);
			leftValue = FormatDisplay (leftValue);
			currentEntry.Append(leftValue.ToString());

			opValue = '/';
			this.displayBox.Text = currentEntry.ToString();
		}

		/// <summary>
		/// Unary keys such as this one act at once on the entry parsed as a number. The result goes
		/// to rightValue and replaces the entry after FormatDisplay, and the pending operator is
		/// left alone. An entry of 0 shows a message and stays 0.
		/// </summary>
		private void btn1perx_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				if(rightValue != 0)
					rightValue = 1 / rightValue;
				else
					MessageBox.Show("Division by 0!", "Error!");
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = rightValue.ToString();
			}
		}

		/// <summary>
		/// Square root of the entry, with the same flow as btn1perx.
		/// </summary>
		private void btnSqrt_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = Math.Sqrt(rightValue);
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = rightValue.ToString();
			}
		}

		/// <summary>
		/// Squares the entry, with the same flow as btn1perx: 12 gives 144.
		/// </summary>
		private void btnx2_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = rightValue * rightValue;
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = rightValue.ToString();
			}
		}

		/// <summary>
		/// Cubes the entry with Math.Pow: 3 gives 27.
		/// </summary>
		private void btnx3_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = Math.Pow(rightValue, 3);
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = rightValue.ToString();
			}
		}

		/// <summary>
		/// x^y is a binary operator like +, with '^' as opValue, and operation computes
		/// Math.Pow(left, right), so 2, x^y, 10, = gives 1024.
		/// </summary>
		private void btnxy_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (opValue == '0')
			{
				leftValue = rightValue;
				memvalue = rightValue;
				rightValue = 0;
			}
			else if (opValue == '^')
			{
				if (newOperand == 0)
				{
					leftValue = operation (opValue);
					rightValue = 0;
				}		
			}
			else
			{
				// With no operand typed after the pending operator, 1 (for * and /) or 0 stands
				// in for it; a typed operand is kept.
				if (newOperand == 1 && (opValue == '*' || opValue == '/'))
					rightValue = 1;
				else if(newOperand == 1 && opValue != '^')
					rightValue = 0;

				if (opValue != '=')
					leftValue = operation (opValue);

			}
			currentEntry.Remove(0, currentEntry.Length);
			leftValue = FormatDisplay (leftValue);
			currentEntry.Append(leftValue.ToString());

			opValue = '^';
			this.displayBox.Text = currentEntry.ToString();
		}

		/// <summary>
		/// Replaces the entry with e raised to it; 1 gives 2.7182818 after FormatDisplay rounds it
		/// to 9 - 1 - 1 = 7 places.
		/// </summary>
		private void btnex_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = Math.Exp(rightValue);
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = currentEntry.ToString();
			}
		}

		/// <summary>
		/// Natural logarithm of the entry, rounded in the same way by FormatDisplay.
		/// </summary>
		private void btnLn_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = Math.Log(rightValue);
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = currentEntry.ToString();
			}
		}

		/// <summary>
		/// The entry is an angle in displayedUnits and is converted to radians first; 30 in degrees
		/// gives a value that FormatDisplay rounds to 0.5.
		/// </summary>
		private void btnSin_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = AsRadians(rightValue);
				rightValue = Math.Sin(rightValue);
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = currentEntry.ToString();
			}
		}

		/// <summary>
		/// Cosine of the entry, with the same conversion and rounding as btnSin.
		/// </summary>
		private void btnCos_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = AsRadians(rightValue);
				rightValue = Math.Cos(rightValue);
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = currentEntry.ToString();
			}

		}

		/// <summary>
		/// Tangent of the entry, with the same conversion and rounding as btnSin.
		/// </summary>
		private void btnTan_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = AsRadians(rightValue);
				rightValue = Math.Tan(rightValue);
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = currentEntry.ToString();
			}
		}

		/// <summary>
		/// Inverse keys return an angle converted from radians to displayedUnits and then rounded
		/// to a whole number, so 0.5 gives 30.
		/// </summary>
		private void btnASin_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = FromRadians (Math.Asin(rightValue));
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
                rightValue = Math.Round(rightValue, 0);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = currentEntry.ToString();
			}
		}

		/// <summary>
		/// Arc cosine, with the same conversion and whole-number rounding as btnASin.
		/// </summary>
		private void btnACos_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = FromRadians (Math.Acos(rightValue));
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
                rightValue = Math.Round(rightValue, 0);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = currentEntry.ToString();
			}
		}

		/// <summary>
		/// Arc tangent, with the same conversion and whole-number rounding as btnASin.
		/// </summary>
		private void btnATan_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (currentEntry.Length > 0)
			{
				rightValue = Convert.ToDouble(currentEntry.ToString());
				rightValue = FromRadians (Math.Atan(rightValue));
				currentEntry.Remove(0, currentEntry.Length);
				rightValue = FormatDisplay (rightValue);
                rightValue = Math.Round(rightValue, 0);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = currentEntry.ToString();
			}

		}

		/// <summary>
		/// Binary key like +, for which operation gives left * right / 100, so 200, %, 15, = gives
		/// 30.
		/// </summary>
		private void btnPercent_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			if (opValue == '0')
			{
				leftValue = rightValue;
				memvalue = rightValue;
				rightValue = 0;
			}
			else if (opValue == '%')
			{
				if (newOperand == 0)
				{
					leftValue = operation (opValue);
					rightValue = 0;
				}		
			}
			else
			{
				// Unlike in the other operator keys, a typed right operand of 0 is kept here; 1
				// stands in only when nothing was typed since the operator.
				if (newOperand == 1 && (opValue == '*' || opValue == '/'))
					rightValue = 1;

				if (opValue == '^')
					if (newOperand == 1)
						rightValue = 0;


				if (opValue != '=')
					leftValue = operation (opValue);

			}
			currentEntry.Remove(0, currentEntry.Length);
			leftValue = FormatDisplay (leftValue);
			currentEntry.Append(leftValue.ToString());

			opValue = '%';
			this.displayBox.Text = currentEntry.ToString();
		}

		/// <summary>
		/// Converts an angle from displayedUnits to the radians that Math.Sin, Math.Cos and
		/// Math.Tan expect; Radians and any other value pass through unchanged.
		/// </summary>
		private double AsRadians (double val)
		{
			switch (displayedUnits)
			{
				case AngleUnits.Degrees:
					return val * Math.PI / 180;
				case AngleUnits.Gradients :
					return val * 360 / 400;
				case AngleUnits.Radians:
				default:
					return val;
			}
		}

		/// <summary>
		/// Converts the radian results of Math.Asin, Math.Acos and Math.Atan back to
		/// displayedUnits; 0.5236 radians gives about 30 degrees.
		/// </summary>
		private double FromRadians (double val)
		{
			switch (displayedUnits)
			{
				case AngleUnits.Degrees:
					return val * 180 / Math.PI;
				case AngleUnits.Gradients:
					return val * 400 / 360;
				case AngleUnits.Radians:
				default:
					return val;
			}
		}

		
		/// <summary>
		/// True when the entry holds any text.
		/// </summary>
		private bool TestEntry()
		{
			if (currentEntry.Length > 0)
				return true;
			return false;
		}

		/// <summary>
		/// Applies c to leftValue and rightValue. It then sets newOperand to 1 and rightValue to 0, so the
		/// next digit starts a new operand.
		/// </summary>
		private double operation (char c)
		{
			double result = 0;
			// memvalue keeps this right operand so a later repeated = can reuse it.
			memvalue = rightValue;

			switch(c)
			{
				case '+':
					newOperand = 1;
					result = leftValue + rightValue;
					rightValue = 0;
					return result;

				case '-':
					newOperand = 1;
					result = leftValue - rightValue;
					rightValue = 0;
					return result;

				case '*':
					newOperand = 1;
					result = leftValue * rightValue;
					rightValue = 0;
					return result;

				case '/':
					newOperand = 1;
					// Division by zero shows a message and yields 0.
					if( rightValue != 0)
						result = leftValue / rightValue;
					else
						MessageBox.Show("Division by 0!");
					rightValue = 0;
					return result;

				case '^':
					newOperand = 1;
					result = Math.Pow (leftValue, rightValue);
					rightValue = 0;
					return result;

				case '=':
					newOperand = 1;
					// '=' applies opValueRem again to the current operands and also stores the
					// result in leftValue.
					result = operation (opValueRem);
					rightValue = 0;
					return leftValue = result;

				case '%':
					newOperand = 1;
					result = (leftValue * rightValue) / 100;
					rightValue = 0;
					return result;

				// With no operator yet ('0'), the typed operand passes through unchanged and newOperand
				// is left as is.
				default:
					result = rightValue;
					rightValue = 0;
					return result;
			}
		}

		#endregion
		
		#region Calculator and memory methods

		/// <summary>
		/// If unitCalc == true Calculator is restored to its normal look; otherwise, it disables most of its functions
		/// </summary>
		/// <param name="unitCalc">determines if the calculator is normal</param>
		private void SetCalculator (bool unitCalc)
		{
			// The digit keys, C and backspace are left as they are in both modes. Decimal mode
			// enables the operator, memory and function keys and disables ':'; time mode reverses
			// this and slides the function pages to position 0.
			if (unitCalc)
			{
				buttonDot.Enabled = true;
				buttoneq.Enabled = true;
				buttondiv.Enabled = true;
				buttonMul.Enabled = true;
				buttonMin.Enabled = true;
				buttonAdd.Enabled = true;
				buttonSign.Enabled = true;
				buttonMP.Enabled = true;
				buttonRecall.Enabled = true;
				btnClearE.Enabled = true;
				btn2points.Enabled = false;
				btn1perx.Enabled = true;
				btnSqrt.Enabled = true; 
				btnx2.Enabled = true; 
				btnxy.Enabled = true;
				btnex.Enabled = true;
				btnx3.Enabled = true;
				btnLn.Enabled = true;
				btnPercent.Enabled = true;
				btnSin.Enabled = true;
				btnASin.Enabled = true;
				btnACos.Enabled = true;
				btnCos.Enabled = true;
				btnATan.Enabled = true;
				btnTan.Enabled = true;
			}
			else
			{
				buttonDot.Enabled = false;
				buttoneq.Enabled = false;
				buttondiv.Enabled = false;
				buttonMul.Enabled = false;
				buttonMin.Enabled = false;
				buttonAdd.Enabled = false;
				buttonSign.Enabled = false;
				buttonMP.Enabled = false;
				buttonRecall.Enabled = false;
				btnClearE.Enabled = false;
				btn2points.Enabled = true;
				
				btn1perx.Enabled = false;
				btnSqrt.Enabled = false;
				btnx2.Enabled = false;
				btnxy.Enabled = false;
				btnex.Enabled = false;
				btnx3.Enabled = false;
				btnLn.Enabled = false;
				btnPercent.Enabled = false;
				btnSin.Enabled = false;
				btnASin.Enabled = false;
				btnACos.Enabled = false;
				btnCos.Enabled = false;
				btnATan.Enabled = false;
				btnTan.Enabled = false;

				//make calculator hide behind the problems
				rPanel.SlideActiveProblem (0);
			}
			// Each key is redrawn at once so that its enabled or disabled look updates.
			buttonDot.Refresh ();
			buttoneq.Refresh ();
			buttondiv.Refresh ();
			buttonMul.Refresh ();
			buttonMin.Refresh ();
			buttonAdd.Refresh ();
			buttonSign.Refresh ();
			buttonMP.Refresh ();
			buttonRecall.Refresh ();
			btnClearE.Refresh ();
			btn2points.Refresh ();
			btn1perx.Refresh ();
			btnSqrt.Refresh ();
			btnx2.Refresh ();
			btnxy.Refresh ();
			btnex.Refresh ();
			btnx3.Refresh ();
			btnLn.Refresh ();
			btnPercent.Refresh ();
			btnSin.Refresh ();
			btnASin.Refresh ();
			btnACos.Refresh ();
			btnCos.Refresh ();
			btnATan.Refresh ();
			btnTan.Refresh ();
		}

		/// <summary>
		/// Checks memories for current entries
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void buttonRecall_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			// Replaces the entry with mem.Recall() as a number, keeps it as rightValue, then
			// refreshes the memory arrows.
			if (mem.Count > 0)
			{
				rightValue = mem.Recall();
				currentEntry.Remove(0, currentEntry.Length);
				currentEntry.Append(rightValue.ToString());
				this.displayBox.Text = currentEntry.ToString();
				SetMemVisibility();
			}

		}

		/// <summary>
		/// Stores the parsed entry in mem as a plain number with no unit; an empty entry counts as 0.
		/// </summary>
		private void buttonMP_Click(object sender, System.EventArgs e)
		{
            if(ActiveDisplayIndex == -1) return;
			mem.Add (currentEntry.Length > 0 ? Convert.ToDouble(currentEntry.ToString()) : 0);
			SetMemVisibility();
		}

		/// <summary>
		/// Shows the pressed image while the arrow is held; MouseUp restores the normal image.
		/// </summary>
		private void MemArrowBox_MouseDown(object sender, MouseEventArgs e)
		{
			IndexedPictureBox arrow = (IndexedPictureBox)sender;
			arrow.Image = GetBmp("resource6");
			arrow.Refresh ();
		}

		private void MemArrowBox_MouseUp(object sender, MouseEventArgs e)
		{
			IndexedPictureBox arrow = (IndexedPictureBox)sender;
			arrow.Image = GetBmp("resource3");
			arrow.Refresh ();
		}

		#endregion

		#region Angle support

		/// <summary>
		/// Angle units for the trig keys; only Degrees is ever assigned in this class.
		/// </summary>
		enum AngleUnits {Degrees, Radians, Gradients};

		#endregion	
	}
}
