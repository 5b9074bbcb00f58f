/*
 * A weight-and-balance form. The user enters a weight, a multiplier, and either an arm or a moment
 * for a chosen position. Saving derives the missing value and stores the entry as a row in a list
 * shown in the data grid. Totals are then recomputed: total weight, total moment divided by the
 * reduction factor, and moment over weight as CG. Typed text reaches the working values valWeight,
 * valArm and valMom through UpdateValue. Save copies those values into a BalanceElement, refreshes
 * totals and grid, and replaces them through ResetControls. After the first save the unused mode's
 * radio button is disabled until SetFields clears the list.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace aviaE6B
{
	/// <summary>
	/// Summary description for ArmForm.
	/// </summary>
	public class ArmForm : ProblemFormBase
	{
		private RadioButton radioARM;
		private RadioButton radioMOM;
		private Label label1;
		private Label label2;
		private ComboBox comboBox2;
		private TextBox textBoxWeight;
		private LabelPanel label3;
		private Label label4;
		private Label label5;
		private ComboBox comboBox3;
		private LabelPanel label6;
		private TextBox textBox1;
		private CustomButton panelMsWeight;
		private CustomButton panelMSValue;
		private DataGrid dataGrid1;
		private CustomButton panelSave;
		private CustomButton panelDelete;
		private ComboBox comboBox1;
		private LabelPanel panelCalc;
		/// <summary>
		/// Summary rows under the grid; UpdateTotal rewrites their text.
		/// </summary>
		private LabelPanel labelTotal = new LabelPanel("Total", LabelPanel.ImageLbl);
		private LabelPanel labelCG = new LabelPanel("CG", LabelPanel.ImageLbl);

		
		/// <summary>
		/// Working values for the entry being typed. BalanceElement stores clones of them, and
		/// ResetControls replaces them with new instances after each save.
		/// </summary>
		Moment	valMom=new Moment();
		Weight	valWeight=new Weight();
		Arm		valArm=new Arm();
		public ArmForm(AVCalculator mainForm):base(mainForm)
		{
			//
			// Required for Win Form Designer support
			//
			InitializeComponent();
			this.Text = "AVIA (E6-B)";

			label3 = new LabelPanel("Weight", LabelPanel.ImageLbl);
			label6 = new LabelPanel("Value", LabelPanel.ImageLbl);

			AddResizeControl(label3, 5, 55, 48, 20);
			AddResizeControl(label6, 158, 55, 48, 20);
			
			label6.Click += new System.EventHandler(label6_Click);
			label3.Click += new System.EventHandler(label3_Click);
			panelSave = new CustomButton("Save Position", CustomButton.bg96x19, Color.Black);
			panelDelete = new CustomButton("Delete position", CustomButton.bg96x19, Color.Black);
			
			AddResizeControl(panelSave, 10, 96, 96, 19);
			AddResizeControl(panelDelete, 138, 96, 96, 19);
			

			// These buttons show the current unit name of the weight and of the arm or moment;
			// clicking one opens a menu of that value's units.
			panelMsWeight = new CustomButton(valWeight.GetUnitName(), CustomButton.bg24x19, Color.Black);
			panelMSValue  = new CustomButton(valArm.GetUnitName(), CustomButton.bg30x19, Color.Black);

			label6.Text = "ARM";
			
			AddResizeControl(panelMsWeight, 54, 72, 24, 19);
			AddResizeControl(panelMSValue,  208, 72, 30, 19);
			
			panelMsWeight.Click += new System.EventHandler(panelMsWeight_Click);
			panelMSValue.Click  += new System.EventHandler(panelMSValue_Click);
			// Only radioARM is handled: both buttons share one container, so checking either
			// changes radioARM and raises this event.
			radioARM.CheckedChanged += new System.EventHandler(radioARM_CheckedChanged);
			
			panelSave.Click += new System.EventHandler(panelSave_Click);
			panelDelete.Click += new System.EventHandler(panelDelete_Click);

			AddResizeControl(labelTotal, 5, 232, 232, 17);
			AddResizeControl(labelCG, 5, 250, 232, 17);
			
			comboBox1.SelectedIndexChanged +=new EventHandler(comboBox1_SelectedIndexChanged);
			this.textBox1.TextChanged +=new EventHandler(textBox1_TextChanged);
			this.textBoxWeight.TextChanged +=new EventHandler(textBoxWeight_TextChanged);

		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		#region Code inserted by Windows Form Designer

		
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.radioARM = new System.Windows.Forms.RadioButton();
			this.radioMOM = new System.Windows.Forms.RadioButton();
			this.comboBox1 = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.comboBox2 = new System.Windows.Forms.ComboBox();
			this.textBoxWeight = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.comboBox3 = new System.Windows.Forms.ComboBox();
			this.label5 = new System.Windows.Forms.Label();
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.dataGrid1 = new System.Windows.Forms.DataGrid();

			// 
			// radioARM
			// 
			this.radioARM.Location = new System.Drawing.Point(5, 8);
			this.radioARM.Size = new System.Drawing.Size(48, 20);
			this.radioARM.Text = "ARM";
			// 
			// radioMOM
			// 
			this.radioMOM.Location = new System.Drawing.Point(64,8);
			this.radioMOM.Size = new System.Drawing.Size(80, 20);
			this.radioMOM.Text = "MOMENT";
			// 

			comboBox1.Items.Add("1");
			comboBox1.Items.Add("10");
			comboBox1.Items.Add("100");
			comboBox1.Items.Add("1000");
			this.comboBox1.Location = new System.Drawing.Point(165, 8);
			
			this.comboBox1.Size = new System.Drawing.Size(56, 21);
			//
			// label1
			//
			this.label1.Location = new System.Drawing.Point(223, 8);
			this.label1.Size = new System.Drawing.Size(24, 16);
			this.label1.Text = "RF";
			//
			// label2
			//
			this.label2.Location = new System.Drawing.Point(5, 32);
			this.label2.Size = new System.Drawing.Size(48, 20);
			this.label2.Text = "Position:";

			comboBox2.Items.Add("Select");
			comboBox2.Items.Add("Aircraft");
			comboBox2.Items.Add("Pilot seat");
			comboBox2.Items.Add("Front Seat Occupants");
			comboBox2.Items.Add("Rear Seat Occupants");
			comboBox2.Items.Add("Fuel - Main Tanks");
			comboBox2.Items.Add("Fuel - Auxilliary Tanks");
			comboBox2.Items.Add("Baggage Front Area");
			comboBox2.Items.Add("Baggage Rear Area");

			this.comboBox2.Location = new System.Drawing.Point(59, 32);
			this.comboBox2.Size = new System.Drawing.Size(163, 21);
			// 
			// textBoxWeight
			// 
			this.textBoxWeight.Location = new System.Drawing.Point(5,72);
			this.textBoxWeight.Size = new System.Drawing.Size(48, 20);
			this.textBoxWeight.Text = "";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(100, 56);
			this.label4.Size = new System.Drawing.Size(28, 16);
			this.label4.Text = "MF";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(86,72);
			this.label5.Size = new System.Drawing.Size(8, 20);
			this.label5.Text = "x";
			// 

			comboBox3.Items.Add("1");
			comboBox3.Items.Add("2");
			comboBox3.Items.Add("3");
			comboBox3.Items.Add("4");
			comboBox3.Items.Add("5");
			comboBox3.Items.Add("6");
			comboBox3.Items.Add("7");
			comboBox3.Items.Add("8");
			comboBox3.Items.Add("9");
			comboBox3.Items.Add("10");
			this.comboBox3.Location = new System.Drawing.Point(100, 72);
			
			this.comboBox3.Size = new System.Drawing.Size(48, 21);

			// 
			// textBox1
			// 
			this.textBox1.Location = new System.Drawing.Point(158,72);
			this.textBox1.Size = new System.Drawing.Size(48, 20);
			this.textBox1.Text = "";
			
			// 
			// dataGrid1
			// 
			this.dataGrid1.Location = new System.Drawing.Point(8, 120);
			this.dataGrid1.Size = new System.Drawing.Size(232, 120);
			this.dataGrid1.Text = "dataGrid1";
			// UpdateGrid replaces this grid before use. Left out of the tab order, it does not take
			// the focus when the form shows: Mono's DataGrid fails on losing it with no data source.
			this.dataGrid1.TabStop = false;
			
			// 
			// ArmForm
			// 
			this.ClientSize = new System.Drawing.Size(242, 270);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.dataGrid1,
																		  this.textBox1,
																		  this.comboBox3,
																		  this.label5,
																		  this.label4,
																		  this.textBoxWeight,
																		  this.comboBox2,
																		  this.label2,
																		  this.label1,
																		  this.comboBox1,
																		  this.radioMOM,
																		  this.radioARM
																	  });
			this.Text = "Weight/Arm/Moment";
		}
#endregion



		/// <summary>
		/// The grid is rebuilt on every change rather than rebound. Saved rows are shown newest
		/// first.
		/// </summary>
		void UpdateGrid()
		{
			this.Controls.Remove(this.dataGrid1);
			// Under Mono a removed grid still follows the position of the list it showed, and fails
			// when that list has grown or shrunk since; it lets go of the list here and is disposed.
			this.dataGrid1.DataSource = null;
			this.dataGrid1.Dispose();
			
			this.dataGrid1 = new System.Windows.Forms.DataGrid();
			this.Controls.Add(this.dataGrid1);
			this.dataGrid1.Location = new System.Drawing.Point(5, 118);
			this.dataGrid1.Size = new System.Drawing.Size(232, 112);
			
			if (balanceElems.Count>0)
				dataGrid1.DataSource=balanceElems;
			else
			{
				// With no saved rows, a placeholder whose properties read empty or null gives the
				// grid an item to build its columns from. It is not in balanceElems, so Delete
				// ignores it.
				ArrayList l=new ArrayList();
				l.Add(new BalanceElement("", null,null,null,this));

				dataGrid1.DataSource=l;				
			}
		}

		/// <summary>
		/// Index 0 of comboBox3 is multiplier 1, and index 0 of comboBox2 is "Select", which Save
		/// rejects. Clearing the boxes raises TextChanged, but UpdateValue ignores empty text.
		/// </summary>
		void ResetControls()
		{
			comboBox3.SelectedIndex = 0;
			comboBox2.SelectedIndex = 0;
			textBox1.Text = "";
			textBoxWeight.Text = "";

			valWeight=new Weight();
			valArm=new Arm();
			valMom=new Moment();

			panelMsWeight.Text	= valWeight.GetUnitName();
			panelMSValue.Text	= (radioARM.Checked? valArm: (Unit)valMom).GetUnitName();
			
		}



		/// <summary>
		/// The problem definition is not read. The form starts empty, with RF 1 and ARM mode, and
		/// UpdateTotal shows zero totals and "?" for CG.
		/// </summary>
		public override void SetFields(ProblemDef problemDef)
		{
			
			balanceElems.Clear();
			
			comboBox1.SelectedIndex = 0;
			comboBox3.SelectedIndex = 0;

			ResetControls();
			UpdateGrid();
			

			radioARM.Enabled = true;
			radioARM.Checked = true;
			radioMOM.Enabled = true;

			
			UpdateTotal();
		}
		
		void radioARM_CheckedChanged(object sender, System.EventArgs e)
		{
			// The box's number was read as the other mode's value, so it is cleared for the new
			// one rather than shown over a value it does not hold.
			textBox1.Text = "";
			if (radioARM.Checked)
			{
				label6.Text = "ARM";
				panelMSValue.Text = valArm.GetUnitName();
			}
			else
			{
				label6.Text = "MOM";
				panelMSValue.Text = valMom.GetUnitName();
			}
		}
		void OnPanelMeasureClick(CustomButton panel, Unit val, System.EventHandler handler)
		{
			// Focus moves to the unit button so neither text box is focused. The value text
			// written back after a unit change is then not parsed again by UpdateValue.
			panel.Focus();
			
			// Each item carries its unit index, which the menu handler assigns to MsUnit.
			ContextMenu m=new ContextMenu();
			for (int i=0; i<val.GetUnitCount(); i++)
			{
				IndexedMenuItem item=new IndexedMenuItem(i);
				item.Text=val.GetUnitName(i);
				item.Click +=handler;
				m.MenuItems.Add(item);
			}
			m.Show(panel, new System.Drawing.Point(0,0)); 
			
		}
		void panelMsWeight_Click(object sender, System.EventArgs e)
		{
			OnPanelMeasureClick(panelMsWeight, this.valWeight, new System.EventHandler(menuItemWeight_Click));
		}
		void panelMSValue_Click(object sender, System.EventArgs e)
		{
			OnPanelMeasureClick(panelMSValue, radioARM.Checked?(Unit)valArm:(Unit)valMom, new System.EventHandler(menuItemValue_Click));
		}
		void menuItemWeight_Click(object sender, System.EventArgs e)
		{
			IndexedMenuItem item=(IndexedMenuItem)sender;
			// Whether the box had text is read before the unit changes, so an empty box stays
			// empty.
			bool needRefresh=textBoxWeight.Text.Length>0;
			valWeight.MsUnit=item.Index;

			panelMsWeight.Text	= valWeight.GetUnitName();
			if (needRefresh)
				this.textBoxWeight.Text=valWeight.DisplayValue;
		}
		void menuItemValue_Click(object sender, System.EventArgs e)
		{
			IndexedMenuItem item=(IndexedMenuItem)sender;
			Unit val=radioARM.Checked?(Unit)valArm:(Unit)valMom;
			bool needRefresh=textBox1.Text.Length>0;
			val.MsUnit=item.Index;

			panelMSValue.Text	= val.GetUnitName();
			if (needRefresh)
				this.textBox1.Text=val.DisplayValue;

		}




		/// <summary>
		/// The reduction factor from comboBox1 (1, 10, 100 or 1000). Moments are shown divided by
		/// it, so 2500 with RF 100 displays as 25.
		/// </summary>
		double RF()
		{
			return float.Parse(this.comboBox1.SelectedItem.ToString());
		}
		/// <summary>
		/// The multiplier from comboBox3 (1 to 10), applied to the weight at save time.
		/// </summary>
		double MF()
		{
			return float.Parse(this.comboBox3.SelectedItem.ToString());
			
			
		}		
		/// <summary>
		/// Rounds, then left-pads with spaces to six characters; longer strings are not cut. For
		/// example, 12.345 with one decimal gives "12.3", padded to "  12.3".
		/// </summary>
		string FormatFloat(double f, int nDecimals)
		{
			string s=Math.Round(f, nDecimals).ToString();
			string sResult="";
			for (int i=0;i<6-s.Length; i++)
				sResult+=" ";
			return sResult+s;
		}
		
		/// <summary>
		/// Sums each saved row's converted weight and moment. Example: 100 at arm 40 and 50 at arm
		/// 80 give weight 150, moment 8000, and CG 8000/150 = 53.33; with RF 10 the moment shows as
		/// 800. CG uses the unscaled moment and shows "?" when the weight is within float epsilon
		/// of zero.
		/// </summary>
		void UpdateTotal()
		{
			double totalWeight=0;
			double totalMoment=0;
			
			for (int i=0; i<balanceElems.Count; i++)
			{
				BalanceElement el=(BalanceElement)balanceElems[i];
				totalMoment+= el.GetMomentUnit().ConvertedVal;
				totalWeight+= el.GetWeightUnit().ConvertedVal;
			}

			this.labelTotal.Text = "   Total      "	+ FormatFloat(totalWeight, 1)+"                    " + FormatFloat(totalMoment/RF(), 1);
			this.labelCG.Text	 = "CG             " + ((totalWeight>=-float.Epsilon&&totalWeight<=float.Epsilon)?"?":(FormatFloat(totalMoment/totalWeight, 2)));
		}

		void panelSave_Click(object sender, System.EventArgs e)
		{

			


			if (comboBox2.SelectedIndex==0)
			{
				MessageBox.Show("Please select a position");
				return;
			}

			if (this.textBoxWeight.TextLength==0)
			{
				MessageBox.Show("Please enter the weight!");
				return;
			}

			// In ARM mode, weight 170 with multiplier 2 and arm 37 becomes weight 340 and moment
			// 12580.
			if (radioARM.Checked)
			{
				if (textBox1.TextLength==0)
				{
					MessageBox.Show("Please enter the arm!");
					return;
				}
				valWeight.Val = valWeight.Val*MF();
				valMom.Val = valArm.Val*valWeight.Val;
			}
			else
			{
				if (textBox1.TextLength==0)
				{
					MessageBox.Show("Please enter the moment!");
					return;
				}
				// Zero is checked only in this mode, where the weight is a divisor. The multiplier
				// is at least 1, so scaling cannot make it zero.
				if (valWeight.Val==0)
				{
					MessageBox.Show("Weight may not be zero" );
					return;
				}
				valWeight.Val = valWeight.Val*MF();
				valArm.Val = valMom.Val/valWeight.Val;
			}
			// Inserting at index 0 keeps the newest row first, matching the grid's row order.
			balanceElems.Insert(0, new BalanceElement(this.comboBox2.SelectedItem.ToString(), valWeight, valArm, valMom, this));

			UpdateTotal();
			UpdateGrid();
			
			// Reset comes after the insert, since the row holds copies taken from the working
			// values.
			ResetControls();
			if (radioARM.Checked)
				radioMOM.Enabled = false;
			else
				radioARM.Enabled = false;
			
		}
		void panelDelete_Click(object sender, System.EventArgs e)
		{
			// The grid is bound to balanceElems whenever it has rows, so the current row index is
			// an index into that list. With only the placeholder, Count is 0 and nothing is
			// removed.
			if (dataGrid1.CurrentRowIndex<this.balanceElems.Count)
			{
				int i=this.dataGrid1.CurrentRowIndex;
				dataGrid1.CurrentRowIndex=0;
				
				balanceElems.RemoveAt(i);
				UpdateTotal();
				UpdateGrid();
			}
			
		}
		/// <summary>
		/// A saved row. The grid shows its public string properties as columns: weight and moment
		/// rounded to one decimal, with the moment divided by the form's RF.
		/// </summary>
		private class BalanceElement
		{
			ArmForm		form;
			string		position;
			Weight		weight;
			Arm			arm;
			Moment		mom;
			
			public string Position
			{
				get
				{
					return position;
				}
			}
			public string Weight
			{
				get
				{
					if (weight==null) return null;
					return Math.Round(weight.ConvertedVal,1).ToString();
				}
			}
			public string Arm
			{
				get
				{
					if (arm==null) return null;
					int n=this.weight==null?2:1;
					return Math.Round(arm.ConvertedVal, n).ToString();
				}
			}
			public string Moment
			{
				get
				{
					if (mom==null) return null;
					// RF is read each time the value is shown, which is why comboBox1's handler
					// rebuilds the grid.
					return Math.Round(mom.ConvertedVal/form.RF(), 1).ToString();
				}
			}

			public BalanceElement(string position, Weight w, Arm arm, Moment mom, ArmForm form)
			{
				this.position	= position;
				
				// Each value is cloned, so later changes to the form's working values leave the
				// row alone. The copy is set to unit index 0.
				if (w!=null){
					weight=(Weight)w.Clone();
					weight.MsUnit=0;
				}
				if (arm!=null){
					this.arm =(Arm)arm.Clone();
					this.arm.MsUnit=0;
				}
				if (mom!=null){
					this.mom=(Moment)mom.Clone();
					this.mom.MsUnit=0;
				}
				this.form=form;
			}
			public void SetArm(Arm a)
			{
				this.arm=a;
			}
			public Arm GetArmUnit()
			{
				return this.arm;
			}
			public Weight GetWeightUnit()
			{
				return this.weight;
			}
			public Moment GetMomentUnit()
			{
				return this.mom;
			}
		}
		/// <summary>
		/// Saved rows, newest first. The grid binds to this list directly when it is non-empty.
		/// </summary>
		ArrayList balanceElems=new ArrayList();

		/// <summary>
		/// Lists only stored memory entries compatible with the current arm or moment. Each item
		/// keeps the memory index, not its menu position, because incompatible entries are skipped.
		/// </summary>
		private void label6_Click(object sender, System.EventArgs e)
		{
			
			Unit val = (radioARM.Checked? (Unit)valArm: (Unit)valMom);
			ContextMenu m =new ContextMenu();
			
			for (int i=0;i<mem.Count; i++)
			{
				if (mem.GetUnit(i).Compatible(val))
				{
					IndexedMenuItem item= new IndexedMenuItem(i);
					item.Text=mem.GetMem(i);
					item.Click+=new EventHandler(OnChangeValueMemVal);
					m.MenuItems.Add(item);
				}
			}
			m.Show(label6, new System.Drawing.Point(0,0)); 
		}

		private void label3_Click(object sender, System.EventArgs e)
		{
			ContextMenu m=new ContextMenu();
			for (int i=0; i<mem.Count; i++)
			{
				if (mem.GetUnit(i).Compatible(valWeight))
				{
					IndexedMenuItem item=new IndexedMenuItem(i);
					item.Text=mem.GetMem(i);
					item.Click +=new EventHandler(OnChangeValueMemWeight);
					m.MenuItems.Add(item);
				}
			}
			m.Show(label3, new System.Drawing.Point(0,0)); 
			
		}
		
		void OnChangeValueMemWeight(object sender, System.EventArgs e)
		{
			IndexedMenuItem item=(IndexedMenuItem)sender;
			
			// A Hybrid entry supplies a converted value. Any other entry supplies its raw value
			// together with its unit index.
			if (mem.GetUnit(item.Index) is Hybrid)
			{
				this.valWeight.ConvertedVal=mem.GetUnit(item.Index).Val;				
			}
			else
			{
				this.valWeight.Val= mem.GetUnit(item.Index).Val;
				this.valWeight.MsUnit = mem.GetUnit(item.Index).MsUnit;
			}
			
			this.panelMsWeight.Text  = valWeight.GetUnitName();
			this.textBoxWeight.Text = this.valWeight.DisplayValue;
			
		}
		void OnChangeValueMemVal(object sender, System.EventArgs e)
		{
			
			Unit val = (radioARM.Checked? (Unit)valArm: (Unit)valMom);
			IndexedMenuItem item=(IndexedMenuItem)sender;
			
			if (mem.GetUnit(item.Index) is Hybrid)
			{
				val.ConvertedVal=mem.GetUnit(item.Index).Val;				
			}
			else
			{
				val.Val= mem.GetUnit(item.Index).Val;
				val.MsUnit = mem.GetUnit(item.Index).MsUnit;
			}
			
			this.panelMSValue.Text  = val.GetUnitName();
			this.textBox1.Text = val.DisplayValue;
			
		}

		/// <summary>
		/// Moments shown in the grid and totals are divided by RF, so both are redrawn.
		/// </summary>
		private void comboBox1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			UpdateGrid();
			UpdateTotal();
		}
		/// <summary>
		/// Only text typed while the box has focus is parsed. Text set by code (unit changes,
		/// memory recall, reset) is skipped, and empty text leaves the value alone. Text that does
		/// not parse shows a message on each change.
		/// </summary>
		void UpdateValue(Unit val, TextBox tbox)
		{
			if ( tbox.Focused)
				if (tbox.TextLength>0)
				{
					try
					{
						val.DisplayValue =tbox.Text;
					}
					catch (FormatException)
					{
						MessageBox.Show("Please enter  a number!");
					}
				}
		}
		private void textBox1_TextChanged(object sender, System.EventArgs e)
		{
			// The same box holds an arm or a moment depending on the mode.
			Unit val = (radioARM.Checked? (Unit)valArm: (Unit)valMom);
			UpdateValue(val, this.textBox1);
		}

		private void textBoxWeight_TextChanged(object sender, System.EventArgs e)
		{
			UpdateValue(valWeight, this.textBoxWeight);
		}
	}
}
