/*
 * Implements a button-driven calculator form: digit entry, the four binary operators plus power,
 * one-operand scientific functions, and a ten-slot memory shown in a combo box. Digits build text
 * in currentEntry, and each change is parsed into rightValue. Operator buttons fold the pending
 * operator into leftValue through operation() and record the new one in opValue. '=' applies it
 * and then repeats the last operator on each further press. One-operand functions rewrite
 * rightValue and the entry in place. Store pushes the entry into Memory, while Recall and the
 * combo load a stored value back into rightValue.
 */
namespace aviaE6B
{
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;

/// <summary>
/// Summary description for StandardCalc.
/// </summary>
public class StandardCalc : System.Windows.Forms.Form
{
    private LabelPanel buttonClear;
    private LabelPanel buttonCE;
    private LabelPanel buttonInverse;
    private LabelPanel buttonCubed;
    private LabelPanel buttonSquare;
    private LabelPanel buttonATan;
    private LabelPanel buttonACos;
    private LabelPanel buttonASin;
    private LabelPanel buttonTan;
    private LabelPanel buttonCos;
    private LabelPanel buttonSine;
    private LabelPanel buttonSqrt;
    private LabelPanel buttonPow;
    private LabelPanel buttonLn;
    private LabelPanel buttonEXP;
    private LabelPanel buttonEnter;
    private LabelPanel buttonMinus;
    private LabelPanel buttonPlus;
    private LabelPanel buttonMult;
    private LabelPanel buttonDiv;
    private LabelPanel buttonCHS;
    private LabelPanel buttonDot;
    private LabelPanel button0;
    private LabelPanel button1;
    private LabelPanel button2;
    private LabelPanel button3;
    private LabelPanel button4;
    private LabelPanel button5;
    private LabelPanel button6;
    private LabelPanel button7;
    private LabelPanel button8;
    private LabelPanel button9;
    private TextBox displayBox;
    private Panel panel1;
    private Panel panel2;
    private Panel panel3;
    private LabelPanel buttonRecall;
    private LabelPanel buttonStore;
    private Panel panel4;
    private ComboBox comboBox1;
    private Label label1;
    private LabelPanel button10;
    private MainMenu mainMenu1;

    /// <summary>
    /// Public and created with the form, so stored values last as long as this form instance.
    /// </summary>
    public Memory mem = new Memory();
    /// <summary>
    /// The operand being typed or just produced by a one-operand function.
    /// </summary>
    private double rightValue = 0;
    /// <summary>
    /// The running result that operators and '=' fold into.
    /// </summary>
    private double leftValue = 0;
    /// <summary>
    /// Holds the display text; almost every handler rewrites it and keeps displayBox in step.
    /// </summary>
    private StringBuilder currentEntry;
    private double test = 0;
    // 1 set la car da sapar la ou es fait l'operation de droite
    private int newOperand = 1;
    /// <summary>
    /// Pending operator: '0' when none, '=' right after an equals press, otherwise one of + - * /
    /// ^.
    /// </summary>
    private char opValue = '0';
    /// <summary>
    /// Last operator applied by '='. buttonEnter_Click never stores '=' here, so the recursion in
    /// operation('=') is one level deep.
    /// </summary>
    private char opValueRem = '0';
    private enum AngleUnits { Degrees, Radians, Gradients }
    private AngleUnits displayedUnits = AngleUnits.Radians;
    /// <summary>
    /// Fixed-size ring of stored values. The write position wraps, so the eleventh store overwrites
    /// the first slot.
    /// </summary>
    public class Memory
    {
        private const int capacity = 10;
        private int nTotal=0;
        private int current=0;
        public Unit[] mem = new Unit[capacity];

        public void Add(double d)
        {
            Hybrid t=new Hybrid();
            t.Val=d;
            Add(t);
        }
       /// <summary>
       /// Example of the wrap: after ten adds current reaches 10 and wraps to 0, so the next add
       /// overwrites slot 0 while nTotal stays 10.
       /// </summary>
       public void Add(Unit u)
       {
           mem[current]=u.Clone();
            current++;
            // nTotal only grows, up to capacity, so it counts filled slots rather than the write
            // position.
            if (nTotal<capacity) nTotal=current;
            if (current>=capacity)
                current-=capacity;

       }

        /// <summary>
        /// Lists slots in array order, not in order of storage, so after a wrap the newest value is
        /// not necessarily last.
        /// </summary>
        public void FillCombo(ComboBox combo)
        {
            combo.Items.Clear();
            for (int i=0; i<nTotal;i++)
                combo.Items.Add(mem[i].DisplayValue);
        }

        public string GetMem(int i)
        {
            return mem[i].DisplayValue+mem[i].GetUnitName();
        }
        public Unit GetUnit(int i)
        {
            return mem[i].Clone();
        }
        /// <summary>
        /// Reads the slot just before the write position, i.e. the most recent Add. With nothing
        /// stored that slot is unset, which is why buttonRecall_Click checks Count first.
        /// </summary>
        public double Recall()
        {
            int useMem=current-1;
            if (useMem<0)
                useMem+=capacity;

            return mem[useMem].ConvertedVal;

        }
        public int Count
        {
            get { return nTotal;}
        }

     }
		

	public StandardCalc()
	{
		InitializeComponent();
		this.Closing += new System.ComponentModel.CancelEventHandler(this.StandardCalc_Closing);
		// Every handler touches currentEntry, so it has to exist before the form can receive
		// clicks.
		currentEntry=new StringBuilder();
		mem.FillCombo(comboBox1);
		this.panel1.BackColor = LabelPanel.ColorBack;
		this.panel2.BackColor = LabelPanel.ColorBack;
		this.panel3.BackColor = LabelPanel.ColorBack;
		this.panel4.BackColor = LabelPanel.ColorBack;
		this.label1.BackColor = LabelPanel.ColorBack;
	}
	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		base.Dispose( disposing );
	}

	#region Windows Form Designer generated code
	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
this.mainMenu1 = new MainMenu();
this.buttonClear = new LabelPanel("C",LabelPanel.ImageRed,Color.Black);
this.buttonCE = new LabelPanel("CE",LabelPanel.ImageRed,Color.Black);
this.buttonInverse = new LabelPanel("1/x");
this.buttonCubed = new LabelPanel("x^3");

this.buttonSquare = new LabelPanel("x^2");
this.buttonATan = new LabelPanel("atan");
this.buttonACos = new LabelPanel("acos");
this.buttonASin = new LabelPanel("asin");
this.buttonTan = new LabelPanel("tan");
this.buttonCos = new LabelPanel("cos");
this.buttonSine = new LabelPanel("sin");
this.buttonSqrt = new LabelPanel("sqrt");
this.buttonPow = new LabelPanel("x^y");
this.buttonLn = new LabelPanel("Ln");
this.buttonEXP = new LabelPanel("exp");
this.buttonEnter = new LabelPanel("=");
this.buttonMinus = new LabelPanel("-");
this.buttonPlus = new LabelPanel("+");
this.buttonMult = new LabelPanel("*");
this.buttonDiv = new LabelPanel("/");
this.buttonCHS = new LabelPanel("+/-");
this.buttonDot = new LabelPanel(".");
this.button0 = new LabelPanel("0");
this.button1 = new LabelPanel("1");
this.button2 = new LabelPanel("2");
this.button3 = new LabelPanel("3");
this.button4 = new LabelPanel("4");
this.button5 = new LabelPanel("5");
this.button6 = new LabelPanel("6");
this.button7 = new LabelPanel("7");
this.button8 = new LabelPanel("8");
this.button9 = new LabelPanel("9");
this.displayBox = new TextBox();
this.panel1 = new Panel();
this.panel2 = new Panel();
this.panel3 = new Panel();
this.buttonRecall = new LabelPanel("Recall",LabelPanel.ImageRed,Color.White);
this.buttonStore = new LabelPanel("Store",LabelPanel.ImageGreen,Color.Black);
this.panel4 = new Panel();
this.comboBox1 = new ComboBox();
this.label1 = new Label();
this.button10 = new LabelPanel("<- PQuest");
this.button10.setColors(Color.Red);




// 
// buttonClear
// 
buttonClear.Location = new System.Drawing.Point(8, 104);
buttonClear.Size = new System.Drawing.Size(30, 20);
buttonClear.Click += new System.EventHandler(this.buttonClear_Click);
// 
// buttonCE
// 
buttonCE.Location = new System.Drawing.Point(40, 104);
buttonCE.Size = new System.Drawing.Size(30, 20);
buttonCE.Click += new System.EventHandler(this.buttonCE_Click); 
// 
// buttonInverse
// 
buttonInverse.Location = new System.Drawing.Point(8, 8);
buttonInverse.Size = new System.Drawing.Size(40, 20);
buttonInverse.Click += new System.EventHandler(this.buttonInverse_Click);
// 
// buttonCubed
// 
buttonCubed.Location = new System.Drawing.Point(8, 56);
buttonCubed.Size = new System.Drawing.Size(40, 20);
buttonCubed.Click += new System.EventHandler(this.buttonCubed_Click);
// 
// buttonSquare
// 
buttonSquare.Location = new System.Drawing.Point(8, 32);
buttonSquare.Size = new System.Drawing.Size(40, 20);
buttonSquare.Click += new System.EventHandler(this.buttonSquare_Click);
// 
// buttonATan
// 
buttonATan.Location = new System.Drawing.Point(104, 32);
buttonATan.Size = new System.Drawing.Size(40, 20);
buttonATan.Click += new System.EventHandler(this.buttonATan_Click);
// 
// buttonACos
// 
buttonACos.Location = new System.Drawing.Point(56, 32);
buttonACos.Size = new System.Drawing.Size(40, 20);
buttonACos.Click += new System.EventHandler(this.buttonACos_Click);

// 
// buttonASin
// 
buttonASin.Location = new System.Drawing.Point(8, 32);
buttonASin.Size = new System.Drawing.Size(40, 20);
this.buttonASin.Click += new System.EventHandler(this.buttonASin_Click);
// 
// buttonTan
// 
buttonTan.Location = new System.Drawing.Point(104, 8);
buttonTan.Size = new System.Drawing.Size(40, 20);
this.buttonTan.Click += new System.EventHandler(this.buttonTan_Click);
// 
// buttonCos
// 
buttonCos.Location = new System.Drawing.Point(56, 8);
buttonCos.Size = new System.Drawing.Size(40, 20);
this.buttonCos.Click += new System.EventHandler(this.buttonCos_Click);
// 
// buttonSine
// 
buttonSine.Location = new System.Drawing.Point(8, 8);
buttonSine.Size = new System.Drawing.Size(40, 20);
this.buttonSine.Click += new System.EventHandler(this.buttonSine_Click);
// 
// buttonSqrt
// 
buttonSqrt.Location = new System.Drawing.Point(104, 56);
buttonSqrt.Size = new System.Drawing.Size(40, 20);
this.buttonSqrt.Click += new System.EventHandler(this.buttonSqrt_Click );
// 
// buttonPow
// 
buttonPow.Location = new System.Drawing.Point(8, 80);
buttonPow.Size = new System.Drawing.Size(40, 20);
this.buttonPow.Click += new System.EventHandler(this.buttonPow_Click);
// 
// buttonLn
// 
buttonLn.Location = new System.Drawing.Point(56, 56);
buttonLn.Size = new System.Drawing.Size(40, 20);
this.buttonLn.Click += new System.EventHandler(this.buttonLn_Click);
// 
// buttonEXP
// 
buttonEXP.Location = new System.Drawing.Point(8, 56);
buttonEXP.Size = new System.Drawing.Size(40, 20);
this.buttonEXP.Click += new System.EventHandler(this.buttonEXP_Click);
// 
// buttonEnter
// 
buttonEnter.Location = new System.Drawing.Point(80, 104);
buttonEnter.Size = new System.Drawing.Size(64, 20);
this.buttonEnter.Click += new System.EventHandler(this.buttonEnter_Click);
// 
// buttonMinus
// 
buttonMinus.Location = new System.Drawing.Point(112, 56);
buttonMinus.Size = new System.Drawing.Size(30, 20);
this.buttonMinus.Click += new System.EventHandler(this.buttonMinus_Click);
// 
// buttonPlus
// 
buttonPlus.Location = new System.Drawing.Point(112, 80);
buttonPlus.Size = new System.Drawing.Size(30, 20);
this.buttonPlus.Click += new System.EventHandler(this.buttonPlus_Click);
// 
// buttonMult
// 
buttonMult.Location = new System.Drawing.Point(112, 32);
buttonMult.Size = new System.Drawing.Size(30, 20);
this.buttonMult.Click += new System.EventHandler(this.buttonMult_Click);
// 
// buttonDiv
// 
buttonDiv.Location = new System.Drawing.Point(112, 8);
buttonDiv.Size = new System.Drawing.Size(30, 20);
this.buttonDiv.Click += new System.EventHandler(this.buttonDiv_Click);
// 
// buttonCHS
// 
buttonCHS.Location = new System.Drawing.Point(72, 80);
buttonCHS.Size = new System.Drawing.Size(30, 20);
this.buttonCHS.Click += new System.EventHandler(this.buttonCHS_Click);
// 
// buttonDot
// 
buttonDot.Location = new System.Drawing.Point(40, 80);
buttonDot.Size = new System.Drawing.Size(30, 20);
this.buttonDot.Click += new System.EventHandler(this.buttonDot_Click);
// 
// button0
// 
button0.Location = new System.Drawing.Point(8, 80);
button0.Size = new System.Drawing.Size(30, 20);
this.button0.Click += new System.EventHandler(this.button0_Click);
// 
// button1
// 
button1.Location = new System.Drawing.Point(8, 56);
button1.Size = new System.Drawing.Size(30, 20);
this.button1.Click += new System.EventHandler(this.button1_Click);
// 
// button2
// 
button2.Location = new System.Drawing.Point(40, 56);
button2.Size = new System.Drawing.Size(30, 20);
this.button2.Click += new System.EventHandler(this.button2_Click);
// 
// button3
// 
button3.Location = new System.Drawing.Point(72, 56);
button3.Size = new System.Drawing.Size(30, 20);
this.button3.Click += new System.EventHandler(this.button3_Click);
// 
// button4
// 
button4.Location = new System.Drawing.Point(8, 32);
button4.Size = new System.Drawing.Size(30, 20);
this.button4.Click += new System.EventHandler(this.button4_Click);
// 
// button5
// 
button5.Location = new System.Drawing.Point(40, 32);
button5.Size = new System.Drawing.Size(30, 20);
this.button5.Click += new System.EventHandler(this.button5_Click);
// 
// button6
// 
button6.Location = new System.Drawing.Point(72, 32);
button6.Size = new System.Drawing.Size(30, 20);
this.button6.Click += new System.EventHandler(this.button6_Click);
// 
// button7
// 
button7.Location = new System.Drawing.Point(8, 8);
button7.Size = new System.Drawing.Size(30, 20);
this.button7.Click += new System.EventHandler(this.button7_Click);
// 
// button8
// 
button8.Location = new System.Drawing.Point(40, 8);
button8.Size = new System.Drawing.Size(30, 20);
this.button8.Click += new System.EventHandler(this.button8_Click);
// 
// button9
// 
button9.Location = new System.Drawing.Point(72, 8);
button9.Size = new System.Drawing.Size(30, 20);
this.button9.Click += new System.EventHandler(this.button9_Click);
// 
// displayBox
// 
displayBox.BackColor = System.Drawing.Color.White ;
displayBox.Location = new System.Drawing.Point(32, 8);
displayBox.Multiline = true ;
displayBox.ReadOnly = true ;
displayBox.Size = new System.Drawing.Size(200, 20);
displayBox.Text = "" ;
displayBox.TextAlign = HorizontalAlignment.Right;
// 
// panel1
// 
this.panel1.Controls.Add(this.buttonTan);
this.panel1.Controls.Add(this.buttonSine);
this.panel1.Controls.Add(this.buttonASin);

this.panel1.Controls.Add(this.buttonACos);
this.panel1.Controls.Add(this.buttonATan);
this.panel1.Controls.Add(this.buttonCos);

this.panel1.Controls.Add(this.buttonEXP);
this.panel1.Controls.Add(this.buttonLn); 
this.panel1.Controls.Add(this.buttonSqrt);
this.panel1.Location = new System.Drawing.Point(80, 56);
this.panel1.Size = new System.Drawing.Size(152, 80);
// 
// panel2
// 
this.panel2.Controls.Add(this.buttonEnter);
this.panel2.Controls.Add(this.buttonMinus);
this.panel2.Controls.Add(this.buttonPlus);

this.panel2.Controls.Add(this.buttonMult);
this.panel2.Controls.Add(this.buttonDiv);
this.panel2.Controls.Add(this.buttonCHS);

this.panel2.Controls.Add(this.buttonDot);
this.panel2.Controls.Add(this.button0);
this.panel2.Controls.Add(this.button1);

this.panel2.Controls.Add(this.buttonCE);
this.panel2.Controls.Add(this.button3);
this.panel2.Controls.Add(this.button4);

this.panel2.Controls.Add(this.button5);
this.panel2.Controls.Add(this.button6);
this.panel2.Controls.Add(this.button7); 
this.panel2.Controls.Add(this.button8);
this.panel2.Controls.Add(this.button9);
this.panel2.Controls.Add(this.buttonClear);
this.panel2.Controls.Add(this.button2);
this.panel2.Location = new System.Drawing.Point(80, 137);
this.panel2.Size = new System.Drawing.Size(152, 129);
// 
// panel3
// 
this.panel3.Controls.Add(this.buttonPow);
this.panel3.Controls.Add(this.buttonCubed);
this.panel3.Controls.Add(this.buttonInverse);
this.panel3.Controls.Add(this.buttonSquare);
this.panel3.Location = new System.Drawing.Point(16, 88);
this.panel3.Size = new System.Drawing.Size(56, 104);
// 
// buttonRecall
// 
this.buttonRecall.Location = new System.Drawing.Point(8, 8);
this.buttonRecall.Size = new System.Drawing.Size(56, 20);
this.buttonRecall.Click += new System.EventHandler(this.buttonRecall_Click);
// 
// buttonStore
// 
this.buttonStore.Location = new System.Drawing.Point(8, 40);
this.buttonStore.Size = new System.Drawing.Size(56, 20);
this.buttonStore.Click += new System.EventHandler(this.buttonStore_Click);
// 
// panel4
// 
this.panel4.Controls.Add(this.buttonStore);
this.panel4.Controls.Add(this.buttonRecall);
this.panel4.Location = new System.Drawing.Point(4, 200);
this.panel4.Size = new System.Drawing.Size(72, 66);
// 
// comboBox1
// 
this.comboBox1.Location = new System.Drawing.Point(80, 32);
this.comboBox1.Size = new System.Drawing.Size(152, 22);
this.comboBox1.SelectedIndexChanged+=new EventHandler(this.comboBox1_SelectedIndexChanged);
// 
// label1
// 
this.label1.Font = new System.Drawing.Font("Times New Roman", 11.25F, System.Drawing.FontStyle.Italic);
this.label1.Location = new System.Drawing.Point(24, 32);
this.label1.Size = new System.Drawing.Size(56, 16);
this.label1.Text = "MEM:";
this.label1.ParentChanged+=new EventHandler(this.label1_ParentChanged_1);
// 
// button10
// 
this.button10.Location = new System.Drawing.Point(8, 56);
this.button10.Size = new System.Drawing.Size(64, 24);
this.button10.Click += new EventHandler(this.button10_Click);
// 
// StandardCalc
// 
ClientSize = new System.Drawing.Size(242, 279);
Controls.Add(this.button10);
Controls.Add(this.label1);
Controls.Add(this.comboBox1);
Controls.Add(this.panel4);
Controls.Add(this.panel3);
Controls.Add(this.panel2);
Controls.Add(this.panel1);
Controls.Add(this.displayBox);
Menu = mainMenu1;
Text = "Calculator";

	}
	#endregion
	/// <summary>
	/// With an operator pending and newOperand at 1, the first digit clears the shown result so a new
	/// operand starts. Later digits append because newOperand is then 0 until operation() sets it back.
	/// </summary>
	private void AddDigit( char c )
	{
		// With no operator pending (opValue '0'), digits keep appending to the first operand even
		// though newOperand starts at 1.
		if( opValue != '0' && newOperand==1)
		{
			newOperand=0;
				currentEntry.Remove( 0, currentEntry.Length );
		}
		currentEntry.Append( c );
		try
		{
			// Each key press re-parses the whole text, so rightValue always matches the display.
			rightValue = Convert.ToDouble( currentEntry.ToString() );
		}
		catch (Exception)
		{
			// A character that makes the text unparseable is dropped, e.g. a second '.' in "1.5."
			// leaves "1.5".
			currentEntry.Remove( currentEntry.Length - 1 , 1 );
		}
		displayBox.Text = currentEntry.ToString() ;
	}

	private void buttonEXP_Click(object sender, System.EventArgs e)
	{
		// Like the other one-operand buttons, this replaces rightValue and the entry text with the
		// result without touching leftValue or opValue.
		rightValue = Math.Exp( rightValue );
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();
	}

	private void buttonStore_Click(object sender, System.EventArgs e)
	{
		// Stores the parsed entry text, which after an operator or '=' is the result in leftValue.
		mem.Add(EntryValue());
		mem.FillCombo(comboBox1);
	}
    
	private void label1_ParentChanged(object sender, System.EventArgs e)
	{
    
	}

	private void label1_ParentChanged_1(object sender, System.EventArgs e)
	{
    
	}

	private void button0_Click(object sender, System.EventArgs e)
	{
		AddDigit('0');
	}

	private void button1_Click(object sender, System.EventArgs e)
	{
		AddDigit( '1' );
	}

	private void button2_Click(object sender, System.EventArgs e)
	{
		AddDigit( '2' );
	}

	private void button3_Click(object sender, System.EventArgs e)
	{
		AddDigit( '3' );
	}

	private void button4_Click(object sender, System.EventArgs e)
	{
		AddDigit( '4' );
	}

	private void button5_Click(object sender, System.EventArgs e)
	{
		AddDigit( '5' );
	}

	private void button6_Click(object sender, System.EventArgs e)
	{
		AddDigit( '6' );
	}

	private void button7_Click(object sender, System.EventArgs e)
	{
		AddDigit( '7' );
	}

	private void button8_Click(object sender, System.EventArgs e)
	{
		AddDigit( '8' );
	}

	private void button9_Click(object sender, System.EventArgs e)
	{
		AddDigit( '9' );
	}

	/// <summary>
	/// Resets every piece of state to its startup value, including the remembered '=' operator.
	/// </summary>
	private void buttonClear_Click(object sender, System.EventArgs e)
	{
		currentEntry.Remove( 0 , currentEntry.Length );
		rightValue = 0;
		leftValue = 0;
		opValue = '0';
		newOperand=1;
		test=0;
		opValueRem = '0';
		displayBox.Text = currentEntry.ToString();
	}

	private void buttonDot_Click(object sender, System.EventArgs e)
	{
		// Puts a leading zero in front, so ".5" is entered as "0.5", also when the point starts a
		// new operand after an operator or '='.
		if (rightValue==0 || (opValue != '0' && newOperand==1))
		{AddDigit('0');}
		// A second decimal point is rejected by AddDigit's parse check.
		AddDigit('.');
	}

	private void buttonCE_Click(object sender, System.EventArgs e)
	{
 		// Drops the last typed character, then re-parses what remains into whichever value the
 		// display belongs to.
 		if (currentEntry.Length > 0)
		{
			currentEntry.Remove( currentEntry.Length - 1 , 1 );
		}
		try
		{
			if (currentEntry.Length > 0)
			{
				if (opValue == '=')
				{
					leftValue = Convert.ToDouble( currentEntry.ToString() );
				}
				else
				{
					rightValue = Convert.ToDouble( currentEntry.ToString() );
				}
			}
			else if (opValue == '=')
			{
				leftValue = 0;
			}
			else
			{
				rightValue = 0;
			}

			
		}
		catch (Exception)
		{
			// When the shortened text no longer parses, e.g. the lone '-' left from "-5", that
			// character is removed too.
			currentEntry.Remove( currentEntry.Length - 1 , 1 );
		}

		displayBox.Text = currentEntry.ToString() ;
	}

	private void buttonCHS_Click(object sender, System.EventArgs e)
	{
		// After '=' the display shows the result in leftValue, so that is the value negated.
		if (opValue == '=')
			leftValue = -leftValue;
		else
			rightValue = -rightValue;
        // With an empty entry the value is still negated, but there is no text to change.
        if (currentEntry.Length==0)
            return;

		// A positive result means a leading '-' was just negated away, so the first character is
		// removed. Otherwise a '-' is prefixed. Example: "5" becomes "-5", and pressing again
		// gives "5".
		if ((opValue == '=' ? leftValue : rightValue)>0)
			currentEntry.Remove(0,1);
		else
			currentEntry.Insert(0,"-");

		displayBox.Text = (opValue == '=' ? leftValue : rightValue).ToString();
	}

	private void buttonPlus_Click(object sender, System.EventArgs e)
	{
		if (opValue != '+' && opValue != '0')
		{
			// A new operand was typed (the text no longer equals leftValue; an entry emptied by
			// CE counts as 0), so the pending operator is applied first. Example: 8 * 2 + gives
			// leftValue 16 and rightValue 0.
			if (leftValue !=EntryValue() || leftValue == rightValue)
			{
				leftValue = operation( opValue );
				rightValue = 0;
            }
			else
			{
				// Here the entry still shows leftValue, so the pending operator runs with its
				// identity operand and leftValue is unchanged. Example: 2 + 3 = then + leaves
				// leftValue 5 and only replaces the operator.
				if (opValue == '*' || opValue == '/')
				{
					rightValue = 1;
				}
				else
				{
					rightValue = 0;
				}

				if (opValue != '=')
				{
					leftValue = operation( opValue );
				}
			}
		}
		else if (opValue != '=')
		{
			leftValue = operation( opValue );
		}

		// The result becomes the entry text, so a later operator can compare it with leftValue.
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( leftValue.ToString() );
		opValue = '+';
		displayBox.Text = currentEntry.ToString() ;
	}

	private void buttonMinus_Click(object sender, System.EventArgs e)
	{
		// Same flow as buttonPlus_Click, ending with '-' pending.
		if (opValue != '-' && opValue != '0')
		{
			if (leftValue !=EntryValue() || leftValue == rightValue)
			{
				leftValue = operation( opValue );
				rightValue = 0;
            }
			else
			{
				if (opValue == '*' || opValue == '/')
				{
					rightValue = 1;
				}
				else
				{
					rightValue = 0;
				}

				if (opValue != '=')
				{
					leftValue = operation( opValue );
				}
			}
		}
		else if (opValue != '=')
		{
			leftValue = operation( opValue );
		}

		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( leftValue.ToString() );
		opValue = '-';
		displayBox.Text = currentEntry.ToString() ;
	}

	private void buttonMult_Click(object sender, System.EventArgs e)
	{
		// Same flow as buttonPlus_Click, ending with '*' pending.
		if (opValue != '*' && opValue != '0')
		{
			if (leftValue !=EntryValue() || leftValue == rightValue)
			{
				leftValue = operation( opValue );
				rightValue = 0;
            }
			else
			{
				if (opValue == '*' || opValue == '/')
				{
					rightValue = 1;
				}
				else
				{
					rightValue = 0;
				}

				if (opValue != '=')
				{
					leftValue = operation( opValue );
				}
			}
		}
		else if (opValue != '=')
		{
			leftValue = operation( opValue );
		}

		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( leftValue.ToString() );
		opValue = '*';
		displayBox.Text = currentEntry.ToString() ;
	}

	private void buttonDiv_Click(object sender, System.EventArgs e)
	{
		// Same flow as buttonPlus_Click, ending with '/' pending.
		if (opValue != '/' && opValue != '0')
		{
			if (leftValue !=EntryValue() || leftValue == rightValue)
			{
				leftValue = operation( opValue );
				rightValue = 0;
            }
			else
			{
				if (opValue == '*' || opValue == '/')
				{
					rightValue = 1;
				}
				else
				{
					rightValue = 0;
				}

				if (opValue != '=')
				{
					leftValue = operation( opValue );
				}
			}
		}
		else if (opValue != '=')
		{
			leftValue = operation( opValue );
		}

		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( leftValue.ToString() );
		opValue = '/';
		displayBox.Text = currentEntry.ToString() ;
	}

	private void buttonInverse_Click(object sender, System.EventArgs e)
	{
		// Double division, so 4 gives 0.25 and 0 gives infinity rather than an exception.
		rightValue = 1/rightValue;
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString() ;
	}

	private void buttonSquare_Click(object sender, System.EventArgs e)
	{
		rightValue = rightValue * rightValue;
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();
	}

	private void buttonCubed_Click(object sender, System.EventArgs e)
	{
		rightValue = Math.Pow(rightValue,3);
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();
	}

	private void buttonPow_Click(object sender, System.EventArgs e)
	{

		// The base moves to leftValue and '^' replaces any pending operator without applying it.
		// The exponent is typed next, as a new entry, and applied by '=' or another operator.
		leftValue = rightValue;
		// Example: 2 x^y 3 = gives Math.Pow(2, 3) = 8.
		opValue = '^';
		rightValue = 0;
		newOperand = 1;
        // Only the display is reset. The old text stays in currentEntry until the next digit
        // clears it, because newOperand is 1.
        displayBox.Text = "0";
	}

	// The typed entry as a number; an empty entry, before any digit or after CE, counts as 0.
	private double EntryValue()
	{
		return currentEntry.Length > 0 ? Convert.ToDouble(currentEntry.ToString()) : 0;
	}

	private double AsRadians(double val)
	{
		switch (displayedUnits)
		{
			case AngleUnits.Degrees:
				// Degrees convert through π/180, e.g. 90 becomes about 1.5708.
				return val*Math.PI/180;
			case AngleUnits.Gradients:
				return val*360/400;
			default:
			case AngleUnits.Radians:
				return val;
		}
	}

	private double FromRadians(double val)
	{
		switch (displayedUnits)
		{
			case AngleUnits.Degrees:
				// For degrees, π becomes 180.
				return val*180/Math.PI;
			case AngleUnits.Gradients:
				return val*400/360;
			default:
			case AngleUnits.Radians:
				return val;
		}
	}
	private void buttonSine_Click(object sender, System.EventArgs e)
	{
		// The input is read in the displayed angle unit and converted before Math.Sin, which works
		// in radians.
		rightValue=AsRadians(rightValue);
		rightValue = Math.Sin(rightValue) ;
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();
	}

	private void buttonCos_Click(object sender, System.EventArgs e)
	{
		rightValue=AsRadians(rightValue);
		rightValue = Math.Cos(rightValue) ;
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();
	}

	private void buttonTan_Click(object sender, System.EventArgs e)
	{
		rightValue=AsRadians(rightValue);
		rightValue = Math.Tan(rightValue) ;
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();

	}

	private void buttonASin_Click(object sender, System.EventArgs e)
	{
		// Math.Asin returns radians, so the result is converted to the displayed unit afterwards.
		// Inputs outside -1 to 1 give NaN.
		rightValue = Math.Asin(rightValue);
        rightValue = FromRadians(rightValue);
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();
	}

	private void buttonACos_Click(object sender, System.EventArgs e)
	{
		rightValue = Math.Acos(rightValue);
        rightValue = FromRadians(rightValue);
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();
	}

	private void buttonATan_Click(object sender, System.EventArgs e)
	{
		rightValue = Math.Atan(rightValue);
        rightValue = FromRadians(rightValue);
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();

	}

	private void buttonLn_Click(object sender, System.EventArgs e)
	{
		// Math.Log gives negative infinity for 0 and NaN for negative input, and that text lands
		// in the entry.
		rightValue = Math.Log( rightValue );
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();
	}

	private void buttonSqrt_Click(object sender, System.EventArgs e)
	{
		rightValue = Math.Sqrt( rightValue );
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = rightValue.ToString();
	}

	/// <summary>
	/// Every binary case sets newOperand to 1, so the next digit starts a fresh entry. '0' means no
	/// operator is pending, and then the typed value passes through as is.
	/// </summary>
	private double operation(char c)
	{
        
		switch(c)
		{
			case '+':
				newOperand=1;
				return leftValue + rightValue;
			case '-':
				newOperand=1;
				return leftValue - rightValue;
			case '*':
				newOperand=1;
				return leftValue * rightValue;
			case '/':
				newOperand=1;
				// Double division: a zero divisor yields an infinity or NaN instead of throwing.
				return leftValue / rightValue;
			case '^':
				newOperand=1;
				return Math.Pow(leftValue, rightValue);
			case '=':
				newOperand=1;
				// Re-runs the remembered operator against the current rightValue. Example: 2 + 3 =
				// gives 5, and each further '=' adds 3 again: 8, then 11.
				leftValue = operation( opValueRem ) ;
				return leftValue;
			// Covers '0', where no operator is pending, e.g. 5 = simply gives 5.
			default:
				return rightValue;
		}
	}

	private void buttonEnter_Click(object sender, System.EventArgs e)
	{
		// Repeated '=' presses must keep the original operator, so only a real operator is
		// remembered.
		if (opValue != '=')
		{
			opValueRem = opValue;
		}
		leftValue = operation( opValue );
		currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( leftValue.ToString() );
		test = rightValue ;
		opValue = '=';
		displayBox.Text = currentEntry.ToString() ;
	}

	private void comboBox1_SelectedIndexChanged(object sender, EventArgs e)
	{
		try {
			// The item text comes from a stored value's DisplayValue. Text that does not parse is
			// reported in a message box, and rightValue stays unchanged.
			rightValue = Convert.ToDouble( comboBox1.SelectedItem.ToString() );
			currentEntry.Remove( 0 , currentEntry.Length );
		currentEntry.Append( rightValue.ToString() );
		displayBox.Text = currentEntry.ToString() ;
		}
		catch (Exception exc)
		{
			MessageBox.Show(exc.Message);
		}
	}

	private void buttonRecall_Click(object sender, EventArgs e)
	{
        // Recall is only valid once something has been stored.
        if (mem.Count > 0)
        {
            rightValue = mem.Recall();
            currentEntry.Remove(0, currentEntry.Length);
            currentEntry.Append(rightValue.ToString());
            displayBox.Text = currentEntry.ToString();
            mem.FillCombo(comboBox1);
        }
	}

	private void button10_Click(object sender, EventArgs e)
	{
		// The button only closes the form when it was opened through ShowCalc; the caller
		// reference is not otherwise used here.
		if (oldForm!=null)
		{
			try {
                this.DialogResult = DialogResult.Retry;
                this.Close();

			}
			catch (Exception exc)
			{
				MessageBox.Show(exc.Message);
			}
		}

	}

	private ProblemFormBase oldForm=null;
 
	public void ShowCalc(ProblemFormBase caller)
	{
		oldForm = caller;
		// Modal: blocks until the form closes.
		this.ShowDialog();
	}
	  protected override void OnPaintBackground(System.Windows.Forms.PaintEventArgs e)
	  {
		// Reapplies the shared background color before every background paint.
		this.BackColor = LabelPanel.ColorBack;
		base.OnPaintBackground(e);
	  }


	private void StandardCalc_Closing(object sender, System.ComponentModel.CancelEventArgs e)
	{
		// DO not dispose of the window, we want it to come back with
		// the memory.
		this.DialogResult = DialogResult.Retry;
		this.Close();
	}

}
}
