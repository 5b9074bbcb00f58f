/*
 * Drives the calculator's screens and its trial and registration code, mostly through private
 * handlers reached by reflection with TestDevice.Call and TestDevice.Field. The tests cover keypad
 * arithmetic, problem formulas, unit display, memory, keypad pages, weight and balance, and the
 * question-image mode. Input goes in one of two ways: Enter and Press call click handlers
 * directly, while Tap sends window messages so the control's own mouse and focus handling runs.
 * TestDevice.Answering answers each message box and collects its text for the assertions.
 */
using System;
using System.Collections;
using System.Linq;
using System.Windows.Forms;
using aviaE6B;
using Xunit;

namespace CSharpTests
{
	[Collection("registry")]
	public class AviaE6BTests
	{
		/// <summary>
		/// xUnit builds a new instance for each test, so every test starts with LocalMachine and
		/// CurrentUser emptied. The shared "registry" collection keeps these tests from running
		/// beside SettingsTests, which clears the same keys.
		/// </summary>
		public AviaE6BTests()
		{
			TestDevice.ClearRegistry();
		}

		// The problem screen as the main menu opens it, and its keypad.
		static ProblemForm Open(AVCalculator av, string problem)
		{
			// First throws if no problem has this name. The cast below fails for problems whose
			// form is not a ProblemForm, so WT/ARM/MOM's ArmForm is opened by hand in its own
			// test.
			ProblemDef p = av.problems.First(d => d.Name == problem);
			p.Form.SetFields(p);
			return (ProblemForm)p.Form;
		}

		static IndexLabelPanel Box(ProblemForm form, int row)
		{
			// Row numbers index the form's problemInputs list, so row 2 of DIST FLN is the box for
			// field 2.
			return (IndexLabelPanel)TestDevice.Field<ArrayList>(form, "problemInputs")[row];
		}

		static void Enter(ProblemForm form, int row, string keys)
		{
			// Clicking the box first makes it the target of the keys that follow; an empty keys
			// string only selects the row.
			TestDevice.Call(form, "textBox_Click", Box(form, row), EventArgs.Empty);
			foreach (char c in keys)
				Press(form, Key(c));
		}

		// The keypad key that types c; C clears the entry, < is backspace, ~ the sign and M is M+.
		static string Key(char c)
		{
			// For example, '=' is at index 6 and maps to buttoneq, while '7' is not in the list
			// and falls through to button7.
			int op = "*/+-^%=<~M".IndexOf(c);
			if (op >= 0)
				return new[] { "buttonMul", "buttondiv", "buttonAdd", "buttonMin", "btnxy", "btnPercent", "buttoneq", "btnBackspace", "buttonSign", "buttonMP" }[op];
			return c == ':' ? "btn2points" : c == '.' ? "buttonDot" : c == 'C' ? "buttonClear" : "button" + c;
		}

		static void Press(object form, string button)
		{
			// The null sender and direct call skip the control itself; use Tap when focus or the
			// control's mouse handling matters.
			TestDevice.Call(form, button + "_Click", null, EventArgs.Empty);
		}

		static ProblemDef Solve(AVCalculator av, string problem, params string[] inputs)
		{
			ProblemDef p = av.problems.First(d => d.Name == problem);
			// Each input goes into fields 0 upward, and UpdateFields runs after every one, so
			// formulas fire as values arrive, just as they do on screen.
			for (int i = 0; i < inputs.Length; i++)
			{
				p.Fields[i].SetDisplayVal(inputs[i]);
				p.UpdateFields(i);
			}
			return p;
		}

		// A tap as the window system hands it to the control: its own mouse handling, focus included.
		static void Tap(Control c)
		{
			// WndProc is protected, so it is reached by reflection; reading c.Handle creates the
			// window if it has none yet.
			var wndProc = typeof(Control).GetMethod("WndProc", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
			// 0x201 and 0x202 are WM_LBUTTONDOWN and WM_LBUTTONUP, a press followed by a release.
			foreach (int msg in new[] { 0x201, 0x202 })
				wndProc.Invoke(c, new object[] { Message.Create(c.Handle, msg, IntPtr.Zero, IntPtr.Zero) });
		}

		// True when the box, drawn as on screen, has a pixel of the given colour (its text's).
		static bool Draws(Control box, System.Drawing.Color color)
		{
			var bmp = new System.Drawing.Bitmap(box.Width, box.Height);
			box.DrawToBitmap(bmp, new System.Drawing.Rectangle(0, 0, box.Width, box.Height));
			// Colours are compared by ToArgb, because Color equality also compares names and a
			// pixel read back never carries one.
			for (int x = 0; x < bmp.Width; x++)
				for (int y = 0; y < bmp.Height; y++)
					if (bmp.GetPixel(x, y).ToArgb() == color.ToArgb())
						return true;
			return false;
		}

		[Fact]
		public void DistanceFlown_IsComputedFromKeypadEntries()
		{
			// Empty question, image folder and image list with mode 0 give the plain calculator;
			// DependentMode_ShowsTheQuestionAndAsksForThePicture passes 1 to get its extra menus.
			var av = new AVCalculator("", "", "", 0);
			Assert.Equal(16, av.problems.Length);
			ProblemForm form = Open(av, "DIST FLN");
			Enter(form, 0, "120");
			Enter(form, 1, "01:30:00");
			// A speed of 120 over 1.5 hours gives 120 × 1.5 = 180 in the distance row.
			TestDevice.Call(form, "calcClick", null, EventArgs.Empty);
			Assert.Equal("180", Box(form, 2).Text);
			// The computed box draws its text in green and the typed box does not, which tells
			// entered values from results.
			Assert.True(Draws(Box(form, 2), System.Drawing.Color.Green));
			Assert.False(Draws(Box(form, 0), System.Drawing.Color.Green));
		}

		[Fact]
		public void Keypad_RetypesAFieldAfterItsError()
		{
			var av = new AVCalculator("", "", "", 0);
			ProblemForm form = Open(av, "ENDUR");
			// The form must be shown so that Tap has real windows to send messages to.
			form.Show();
			Action<int, string> type = (row, keys) =>
			{
				Tap(Box(form, row));
				foreach (char c in keys)
					Tap(TestDevice.Field<CustomButton>(form, Key(c)));
			};
			CustomButton compute = TestDevice.Field<CustomButton>(form, "btnCompute");
			// Everything that can raise a message box runs inside Answering, which clicks OK and
			// records each text.
			var shown = TestDevice.Answering(DialogResult.OK, () =>
			{
				type(0, "50");
				type(2, "2:30");
				Tap(compute);
				// C clears the rejected "2:30" before the full HH:MM:SS is typed.
				type(2, "C02:30:00");
				Tap(compute);
			});
			// Only the first compute complains, so the retyped time is accepted.
			Assert.Equal(new[] { "Invalid format.Format required for HMS: HH:MM:SS" }, shown);
			// 50 over 2.5 hours gives 50 / 2.5 = 20 in row 1.
			Assert.Equal("20", Box(form, 1).Text);
			form.Hide();
		}

		[Fact]
		public void Keypad_ChainsOperatorsAndEditsItsEntry()
		{
			var av = new AVCalculator("", "", "", 0);
			ProblemForm form = Open(av, "DIST FLN");
			var cases = new[]
			{
				new[] { "C2*3^2=", "36" }, new[] { "C2+3^2=", "25" },	// x^y keeps the operand typed before it
				new[] { "C4*5%10=", "2" },	// and so does %
				new[] { "C2^3+1=", "9" },	// an operator keeps the exponent just typed
				new[] { "C5~<+3=", "3" },	// backspace emptying "-5" leaves an operand of 0
				new[] { "C2+.5=", "2.5" },	// a point that starts an operand keeps it
			};
			foreach (var c in cases)
			{
				// Each case reselects row 0 and starts with C, so no result carries over; for
				// instance C4*5%10= takes 10 % of 5 as 0.5, then 4 × 0.5 = 2.
				Enter(form, 0, c[0]);
				Assert.Equal(c[1], Box(form, 0).Text);
			}
			// M+ with an empty entry stores 0, giving one memory item that recalls as 0.
			Enter(form, 0, "CM");
			Assert.Equal(new[] { 1.0, 0 }, new[] { av.mem.Count, av.mem.Recall() });
			// Backspace on a time takes one character.
			Enter(form, 1, "01:30:00<");
			Assert.Equal("01:30:0", Box(form, 1).Text);
		}

		[Fact]
		public void Problems_ComputeTheirResults()
		{
			var av = new AVCalculator("", "", "", 0);
			ProblemDef p = Solve(av, "HDG/GS", "90", "20", "100", "360");
			Assert.Equal(new[] { "98", "11.5" }, new[] { p.Fields[4].GetDisplayValue(), p.Fields[5].GetDisplayValue() });
			// A 20 wind from 300 on a 270 runway is 30 degrees off, giving a crosswind of 20 × sin
			// 30 = 10 and a headwind of 20 × cos 30 ≈ 17.3.
			p = Solve(av, "X/H - WIND", "300", "20", "270");
			Assert.Equal(new[] { "10", "17.3" }, new[] { p.Fields[3].GetDisplayValue(), p.Fields[4].GetDisplayValue() });
			p = Solve(av, "P-D/ALT", "5000", "29.42", "25");
			Assert.Equal(new[] { "5466.8", "7828.7" }, new[] { p.Fields[3].GetDisplayValue(), p.Fields[4].GetDisplayValue() });
			p = Solve(av, "REQ TAS", "270", "20", "5", "100");
			Assert.Equal("353.5", p.Fields[5].GetDisplayValue());
			// Calm wind, and wind straight behind.
			p = Solve(av, "REQ TAS", "0", "0", "90", "120");
			Assert.Equal(new[] { "120", "90" }, new[] { p.Fields[4].GetDisplayValue(), p.Fields[5].GetDisplayValue() });
			// A 20 wind from 0 on a course of 180 blows straight along it, so the heading stays
			// 180 and the TAS is 120 − 20 = 100.
			p = Solve(av, "REQ TAS", "0", "20", "180", "120");
			Assert.Equal(new[] { "100", "180" }, new[] { p.Fields[4].GetDisplayValue(), p.Fields[5].GetDisplayValue() });
		}

		[Fact]
		public void ProblemDef_FillsEachFieldOnceFromTheFieldsJustChanged()
		{
			var av = new AVCalculator("", "", "", 0);
			// 95 at 60 takes 95 / 60 hours, shown as 01:35:00 and flagged as calculated.
			ProblemDef p = Solve(av, "LEG TIME", "95", "60");
			Assert.Equal("01:35:00", p.Fields[2].GetDisplayValue());
			Assert.True(p.Fields[2].Calculated);

			// A new time recomputes the speed; the distance already fits and stays entered.
			p.Fields[2].SetDisplayVal("02:00:00");
			// The new time gives a speed of 95 / 2 = 47.5, while the distance keeps its entered
			// flag.
			p.UpdateFields(2);
			Assert.Equal("47.5", p.Fields[1].GetDisplayValue());
			Assert.True(p.Fields[1].Calculated);
			Assert.False(p.Fields[0].Calculated);

			// A formula's range code empties its field and becomes the message.
			var error = Assert.Throws<ApplicationException>(() => Solve(av, "HDG/GS", "90", "120", "100", "360"));
			Assert.Equal("True air speed too small! (TAS > WSPD)", error.Message);
			// The failed output field is left without a value rather than keeping a stale one.
			Assert.False(av.problems.First(d => d.Name == "HDG/GS").Fields[5].HasValue);

			// After a failed formula the next problem gets the last good result.
			Open(av, "LEG TIME");
			// 210 at 84 is 2.5 hours; the speed of 0 that follows fails, and ENDUR then opens with
			// that 02:30:00 in its time row.
			p = Solve(av, "LEG TIME", "210", "84");
			p.Fields[1].SetDisplayVal("0");
			Assert.Throws<ApplicationException>(() => p.UpdateFields(1));
			Assert.Equal("02:30:00", Box(Open(av, "ENDUR"), 2).Text);
		}

		[Fact]
		public void Time_ShowsWholeSecondsAndReadsOnlyHoursMinutesSeconds()
		{
			var t = new aviaE6B.Time();
			t.DisplayValue = "00:20:00";
			Assert.Equal("00:20:00", t.DisplayValue);
			// Val is in hours, so 95/60 shows as 01:35:00.
			t.Val = 95 / 60.0;
			Assert.Equal("01:35:00", t.DisplayValue);
			// 1.99999 hours is 7199.96 seconds, which rounds to the whole second 02:00:00 rather
			// than 01:59:59.
			t.Val = 1.99999;
			Assert.Equal("02:00:00", t.DisplayValue);
			// Unit 1 shows the same Val as plain hours.
			t.MsUnit = 1;
			Assert.Equal("2", t.DisplayValue);
			t.MsUnit = 0;
			// In the HH:MM:SS unit, a time without seconds is refused with ApplicationException.
			Assert.Throws<ApplicationException>(() => t.DisplayValue = "1:30");
		}

		[Fact]
		public void Units_ShowTheStoredValueInTheChosenUnitAndReadItBack()
		{
			// Val is stored in the base unit, and unit 2 here multiplies by 1.852: 180 × 1.852 =
			// 333.36, shown as 333.4.
			var d = new Distance { Val = 180, MsUnit = 2 };
			Assert.Equal("333.4", d.DisplayValue);
			// Reading back divides: 18.52 / 1.852 = 10.
			d.DisplayValue = "18.52";
			Assert.Equal(10, d.Val, 4);
			// 25 × 9/5 + 32 = 77, and in unit 1 25 + 273.15 = 298.15.
			var t = new Temperature { Val = 25, MsUnit = 2 };
			Assert.Equal("77", t.DisplayValue);
			t.MsUnit = 1;
			Assert.Equal("298.15", t.DisplayValue);
			// 100 × 1.852 = 185.2, and 29.92 × 2.54 ≈ 76.
			Assert.Equal("185.2", new Speed { Val = 100, MsUnit = 1 }.DisplayValue);
			Assert.Equal("76", new Bar { Val = 29.92, MsUnit = 1 }.DisplayValue);
			Assert.False(new Speed().Compatible(new Distance()));
			// A zero and a point, as typed before the decimals, read as zero.
			foreach (Unit u in new Unit[] { new Distance { Val = 7 }, new Bar { Val = 7 }, new Temperature { Val = 7 }, new Hybrid { Val = 7 } })
			{
				u.DisplayValue = "0.";
				Assert.Equal(0, u.Val, 4);
			}
		}

		[Fact]
		public void UnitMenu_ShowsTheFieldInTheChosenUnit()
		{
			var av = new AVCalculator("", "", "", 0);
			ProblemForm form = Open(av, "DIST FLN");
			Enter(form, 2, "180");
			TestDevice.Call(form, "calcClick", null, EventArgs.Empty);
			// Menu index 2 selects the unit, as MsUnit 2 did in the unit test above.
			var km = new IndexedMenuItem(2);
			av.problems[0].Fields[2].OnChangeMeasure(km, EventArgs.Empty);
			// The field changes its unit and the form then redraws the box, so both handlers need
			// the event.
			form.OnChangeMeasure(km, EventArgs.Empty);
			Assert.Equal("333.4", Box(form, 2).Text);
		}

		[Fact]
		public void Keypad_TurnsItsFunctionPagesAndGoesToTheColonPageForTime()
		{
			var av = new AVCalculator("", "", "", 0);
			ProblemForm form = Open(av, "DIST FLN");
			RollingPanel pages = TestDevice.Field<RollingPanel>(form, "rPanel");
			// rPanel is the RollingPanel holding the keypad pages; its button moves to page 1
			// while 1 is less than the page count.
			Enter(form, 0, "3");
			TestDevice.Call(pages, "btnPanel_Click", null, EventArgs.Empty);
			Assert.Equal(1, pages.ActiveProblem);
			// The x² key on the second page squares the 3 typed, giving 9.
			Press(form, "btnx2");
			Assert.Equal("9", Box(form, 0).Text);
			// Selecting the time row brings the keypad back to page 0.
			Enter(form, 1, "");
			Assert.Equal(0, pages.ActiveProblem);
		}

		[Fact]
		public void ProblemDownArrow_ShowsTheProblemAgainWithOnlyItsOwnRows()
		{
			var av = new AVCalculator("", "", "", 0);
			ProblemForm form = Open(av, "DIST FLN");
			// Opening GS loads it into the same form, so the down arrow has to bring DIST FLN
			// back.
			Open(av, "GS");
			Press(form, "ProblemDownArrow");
			Assert.Equal("DIST FLN", TestDevice.Field<ProblemDef>(form, "problem").Name);
			// Every non-null problem panel is counted, so rows left over from GS would push the
			// total past 2 × 3.
			int rows = TestDevice.Field<ChildPanel[]>(form, "ProblemPanels").Where(p => p != null).Sum(p => p.Controls.OfType<IndexLabelPanel>().Count());
			Assert.Equal(2 * 3, rows);
			// The down arrow has no disabled image: disabled, it draws its caption only.
			var arrow = new CustomButton("", CustomButton.bgdownarrow, System.Drawing.Color.Black) { Size = new System.Drawing.Size(21, 19) };
			arrow.Enabled = false;
			Assert.False(Draws(arrow, System.Drawing.Color.Green));
		}

		[Fact]
		public void OperationsMenu_LeavesTheBoxBeingEditedWithTheProblemItLeaves()
		{
			var av = new AVCalculator("", "", "", 0);
			ProblemForm form = Open(av, "REQ TAS");
			// The form is shown so that the taps reach real windows, and the box being edited then
			// holds a half-typed 9.
			form.Show();
			Tap(Box(form, 0));
			Tap(TestDevice.Field<CustomButton>(form, Key('9')));
			MenuItem operations = form.Menu.MenuItems.Cast<MenuItem>().First(m => m.Text == "Operations");
			operations.MenuItems.Cast<MenuItem>().First(m => m.Text == "DIST FLN").PerformClick();
			form.Hide();
			Assert.Equal("DIST FLN", TestDevice.Field<ProblemDef>(form, "problem").Name);
			// After the switch, all three DIST FLN boxes are empty, so the 9 typed for REQ TAS
			// does not carry over.
			Assert.Equal(new[] { "", "", "" }, Enumerable.Range(0, 3).Select(row => Box(form, row).Text));
		}

		[Fact]
		public void RollingPanel_ShowsOnePanelAndCyclesOnItsButton()
		{
			var panels = new ChildPanel[4];
			for (int i = 0; i < 3; i++)
				panels[i] = new ChildPanel();
			// panels has four slots but count is 3, so only three are added; each add shows its
			// own panel, and the constructor's final SlideActiveProblem(0) goes back to the first.
			var rolling = new RollingPanel(new System.Drawing.Size(90, 80), new System.Drawing.Point(1, 188), true, panels, 10, 3);
			Assert.Equal(3, rolling.TotalChilds);
			Assert.Equal(new[] { true, false, false }, panels.Take(3).Select(c => c.active));
			// cycle is true, so the click after the last index, 2, wraps to 0.
			foreach (int expected in new[] { 1, 2, 0 })
			{
				TestDevice.Call(rolling, "btnPanel_Click", null, EventArgs.Empty);
				Assert.Equal(expected, rolling.ActiveProblem);
			}
			panels[3] = new ChildPanel();
			// AddChildPanel shows the panel it appends, so the new one at index 3 becomes active.
			rolling.AddChildPanel(panels[3]);
			Assert.Equal(new[] { 3, 4 }, new[] { rolling.ActiveProblem, rolling.TotalChilds });
			rolling.SlideActiveProblem(1);
			Assert.Equal(new[] { false, true, false, false }, panels.Select(c => c.active));
		}

		[Fact]
		public void Memory_KeepsAFieldForAnotherProblemAndAKeypadValue()
		{
			var av = new AVCalculator("", "", "", 0);
			ProblemForm form = Open(av, "DIST FLN");
			Enter(form, 2, "180");
			TestDevice.Call(form, "calcClick", null, EventArgs.Empty);
			// The index 2 on the button picks field 2, so the computed 180 goes into memory.
			TestDevice.Call(form, "MemoryButton_Click", new IndexCustomButton("M", 2), EventArgs.Empty);

			form = Open(av, "GS");
			TestDevice.Call(form, "menuItem5_Click", null, EventArgs.Empty);
			// currentField is set by reflection because nothing here taps a box of the GS form.
			typeof(ProblemForm).GetField("currentField", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(form, 0);
			// Memory item 0 is the 180 stored from DIST FLN.
			form.OnChangeValueMem(new IndexedMenuItem(0), EventArgs.Empty);
			Assert.Equal("180", Box(form, 0).Text);

			Enter(form, 2, "60");
			// M+ adds the 60 typed as a second memory item.
			Press(form, "buttonMP");
			Enter(form, 0, "");
			// Recall puts the 60 just stored into row 0, the row selected by the empty Enter.
			Press(form, "buttonRecall");
			Assert.Equal("60", Box(form, 0).Text);
			Assert.Equal(2, av.mem.Count);
		}

		[Fact]
		public void StandardCalc_OpensFromTheProblemScreenAndKeepsItsMemory()
		{
			var av = new AVCalculator("", "", "", 0);
			ProblemForm form = Open(av, "DIST FLN");
			// The timer acts from within menuItem6_Click while the calculator is open; every 50 ms
			// it looks for a visible StandardCalc and stops once it finds one.
			var timer = new Timer { Interval = 50 };
			string shown = null;
			int items = -1;
			timer.Tick += (s, e) =>
			{
				StandardCalc calc = Application.OpenForms.OfType<StandardCalc>().FirstOrDefault(f => f.Visible);
				if (calc == null) return;
				timer.Stop();
				if (shown == null)
					foreach (string b in new[] { "button2", "buttonPlus", "button3", "buttonEnter", "buttonStore" })
						Press(calc, b);
				shown = TestDevice.Field<TextBox>(calc, "displayBox").Text;
				items = TestDevice.Field<ComboBox>(calc, "comboBox1").Items.Count;
				// The close is posted with BeginInvoke so that it runs after this tick returns;
				// the menu click then returns and the loop can open the calculator again.
				calc.BeginInvoke((Action)(() => TestDevice.Call(calc, "button10_Click", null, EventArgs.Empty)));
			};
			for (int i = 0; i < 2; i++)
			{
				timer.Start();
				TestDevice.Call(form, "menuItem6_Click", null, EventArgs.Empty);
			}
			timer.Dispose();
			// 2 + 3 = 5 is still shown, and the one stored item is still in the list, after the
			// calculator is closed and reopened.
			Assert.Equal("5", shown);
			Assert.Equal(1, items);
		}

		[Fact]
		public void StandardCalc_ChainsOperatorsAndStoresWhatItShows()
		{
			var calc = new StandardCalc();
			Func<string, string> keys = k =>
			{
				foreach (char c in k)
				{
					// Each char maps by its position in this string, so 'S' at index 9 is
					// buttonStore and 'r' at index 10 is buttonSqrt; digits fall through to button
					// plus the digit.
					int op = "+-*^=.~<CSr".IndexOf(c);
					Press(calc, op < 0 ? "button" + c : new[] { "buttonPlus", "buttonMinus", "buttonMult", "buttonPow", "buttonEnter", "buttonDot", "buttonCHS", "buttonCE", "buttonClear", "buttonStore", "buttonSqrt" }[op]);
				}
				return TestDevice.Field<TextBox>(calc, "displayBox").Text;
			};
			Assert.Equal("9", keys("C2+3^2="));	// the exponent starts a new entry
			Assert.Equal("5.5", keys("C5+.5="));	// a point first starts "0."
			Assert.Equal("-5", keys("C2+3=~"));	// the sign changes the result shown
			Assert.Equal("-4", keys("+1="));
			Assert.Equal("3", keys("C8*2<+3="));	// CE emptying the entry leaves an operand of 0
			// C clears first, so Store finds nothing typed.
			keys("CS");	// Store with nothing typed stores 0
			Assert.Equal(new[] { 1.0, 0 }, new[] { calc.mem.Count, calc.mem.Recall() });
			// The square root of 9 is 3.
			keys("C9rS");	// Store keeps the root shown, not the 9 typed
			Assert.Equal(3, calc.mem.Recall());
		}

		[Fact]
		public void WeightArmMoment_SavesAndDeletesPositionsWithTotalsAndCG()
		{
			var av = new AVCalculator("", "", "", 0);
			ProblemDef p = av.problems.First(d => d.Name == "WT/ARM/MOM");
			var arm = (ArmForm)p.Form;
			arm.SetFields(p);
			arm.Show();
			// The memory items are 0 → 1500, 1 → 40 and 2 → 170; the loop below uses items 0 and 2
			// as weights and item 1 as their arm.
			av.mem.Add(1500.0);
			av.mem.Add(40.0);
			av.mem.Add(170.0);
			foreach (int weight in new[] { 0, 2 })
			{
				TestDevice.Field<ComboBox>(arm, "comboBox2").SelectedIndex = 1;
				TestDevice.Call(arm, "OnChangeValueMemWeight", new IndexedMenuItem(weight), EventArgs.Empty);
				TestDevice.Call(arm, "OnChangeValueMemVal", new IndexedMenuItem(1), EventArgs.Empty);
				TestDevice.Call(arm, "panelSave_Click", null, EventArgs.Empty);
			}
			LabelPanel total = TestDevice.Field<LabelPanel>(arm, "labelTotal"), cg = TestDevice.Field<LabelPanel>(arm, "labelCG");
			// The weights add to 1500 + 170 = 1670, the moments to 1500 × 40 + 170 × 40 = 66800,
			// and the CG is 66800 / 1670 = 40.
			Assert.Equal(new[] { "1670", "66800", "40" }, Numbers(total.Text, cg.Text));

			TestDevice.Field<DataGrid>(arm, "dataGrid1").CurrentRowIndex = 1;
			TestDevice.Call(arm, "panelDelete_Click", null, EventArgs.Empty);
			// The remaining position is 170 at 40, so its moment is 6800 and the CG stays 40.
			Assert.Equal(new[] { "170", "6800", "40" }, Numbers(total.Text, cg.Text));

			// An arm typed before a switch to MOMENT is not saved as a moment of 0.
			arm.SetFields(p);
			TestDevice.Field<ComboBox>(arm, "comboBox2").SelectedIndex = 1;
			TestDevice.Call(arm, "OnChangeValueMemWeight", new IndexedMenuItem(0), EventArgs.Empty);
			TestDevice.Call(arm, "OnChangeValueMemVal", new IndexedMenuItem(1), EventArgs.Empty);
			// The arm is typed before MOMENT is chosen, so saving with the moment radio checked
			// must ask for a moment.
			TestDevice.Field<RadioButton>(arm, "radioMOM").Checked = true;
			var shown = TestDevice.Answering(DialogResult.OK, () => TestDevice.Call(arm, "panelSave_Click", null, EventArgs.Empty));
			Assert.Equal(new[] { "Please enter the moment!" }, shown);
			arm.Hide();
		}

		static string[] Numbers(params string[] texts)
		{
			// Only words that start with a digit are kept, so the assertions compare the labels'
			// numbers in order and ignore their wording.
			return texts.SelectMany(t => t.Split(' ')).Where(w => w.Length > 0 && char.IsDigit(w[0])).ToArray();
		}

		[Fact]
		public void Trial_FirstRunAsksToRegisterOnDayOne()
		{
			var reg = new Settings.InterfaceR();
			// Only the product key and the Security key under CurrentUser exist, so Installed is
			// false until FirstRun.
			reg.CreateSubKeyLM(@"SOFTWARE\ZALRARO CORP\FC");
			reg.CreateSubKeyCU(@"Security\Software\Microsoft");
			var support = new Support();
			Assert.False((bool)TestDevice.Call(support, "Installed"));
			TestDevice.Call(support, "FirstRun");
			bool ok = false;
			// Answering No to the register prompt still lets Check return true on day 1.
			var shown = TestDevice.Answering(DialogResult.No, () => ok = (bool)TestDevice.Call(support, "Check", 0));
			Assert.True(ok);
			Assert.Equal(new[] { "Day 1 from the 15 days trial period. Register now?" }, shown);
			Assert.True((bool)TestDevice.Call(support, "Installed"));
		}

		[Fact]
		public void Registration_RefusesMalformedSerialsMissingDataAndKeysThatFailTheCheck()
		{
			new Settings.InterfaceR().CreateSubKeyLM(@"SOFTWARE\ZALRARO CORP\FC");
			var form = new aviaE6B.Registration();
			TestDevice.Call(form, "Registration_Load", form, EventArgs.Empty);
			var cases = new[]
			{
				new[] { "Pilot", "12G4", "0000", "ABCD", "abcd", "Invalid activation key format!" },
				new[] { "Pilot", "1234", "000", "ABCD", "abcd", "Invalid activation key format!" },
				new[] { "", "1234", "0000", "ABCD", "abcd", "Please enter all the registration data!" },
				new[] { "Pilot", "1234", "0000", "ABCD", "abcd", "Invalid ActivationKey !" },
			};
			string[] boxes = { "LicenseeBox", "p1box", "p2box", "p3box", "p4box" };
			foreach (var c in cases)
			{
				// Each case fills the licensee box and the four serial parts, then takes exactly
				// one message from Register.
				for (int i = 0; i < boxes.Length; i++)
					TestDevice.Field<TextBox>(form, boxes[i]).Text = c[i];
				var shown = TestDevice.Answering(DialogResult.OK, () => TestDevice.Call(form, "btnRegister_Click", null, EventArgs.Empty));
				Assert.Equal(new[] { c[5] }, shown);
			}
			// No refusal closes the form, sets a registered state or writes a serial.
			Assert.Equal(DialogResult.None, form.DialogResult);
			Assert.Equal(0, (int)TestDevice.Call(new Support(), "State"));
			Assert.Equal("", new Settings.InterfaceR().GetSKeyValueLM(@"SOFTWARE\ZALRARO CORP\FC", "SN"));
		}

		[Fact]
		public void DependentMode_ShowsTheQuestionAndAsksForThePicture()
		{
			// The image list starts with an empty entry; the menu skips it and drops the
			// extensions, giving items a and b.
			var av = new AVCalculator("Which heading?", @"\Program Files\PilotQuest\Img", ",a.jpg,b.jpg", 1);
			ProblemForm form = Open(av, "HDG/GS");
			MainMenu menu = TestDevice.Field<MainMenu>(form, "mainMenu1");
			Assert.Equal(new[] { "Q", "Img" }, new[] { menu.MenuItems[0].Text, menu.MenuItems[1].Text });
			Assert.Equal(new[] { "a", "b" }, menu.MenuItems[1].MenuItems.Cast<MenuItem>().Select(m => m.Text));
			// The Q menu shows the question text in a message box.
			var shown = TestDevice.Answering(DialogResult.OK, () => menu.MenuItems[0].PerformClick());
			Assert.Equal(new[] { "Which heading?" }, shown);
			// The core library stand-in reports the request on stderr; pimg.exe is not here.
			menu.MenuItems[1].MenuItems[0].PerformClick();
		}
	}
}
