/*
 * Describes one field of a calculation: a value held in a unit object, a flag for whether it has a
 * value, a flag for whether it was computed, and the formulas that derive it from other fields.
 * Val, ConvertedVal, Unit and SetDisplayVal with text each raise the has-value flag, while Clear
 * lowers both flags without erasing the number. The owning ProblemDef reads Formulas and
 * Dependencies to recompute it.
 */
using System;
using System.Drawing;

namespace aviaE6B
{
	public class FieldDef	
	{
		 private string name;
		 public Color pcolor;
		 private Formula[] formulas;
		 public bool bValue = false;
		 private Unit val;
		 private bool calculated = false;
		 public ProblemDef Problem;
		 public string Name {
			 get { return name; }
		 }
			
		public delegate double FieldFormula(double[] values);
		public class Formula {
			/// <summary>
			/// Indexes into the owning problem's Fields array; the formula receives their values in
			/// this order.
			/// </summary>
			private int[] deps;
			public FieldFormula formula;
			
			public Formula(int[] deps, FieldFormula formula) {
				this.deps = deps;
				this.formula = formula;
			}
			public int[] Dependencies {
				get { return deps; }
			}
		}
		public Formula[] Formulas {
			get { return formulas; }
		}
		
		public bool HasValue {
			get { return bValue; }
		}
		
		public FieldDef(string name, Type measureType, int[] dependencies, FieldFormula formula, Color c) {
			this.name = name;
			this.pcolor = c;
			formulas = new Formula[1];
			formulas[0] = new Formula(dependencies, formula);
			// measureType must derive from Unit and have a public parameterless constructor, or
			// this line throws.
			val = (Unit)measureType.GetConstructor(new Type[0]).Invoke(null);
		}
		
		public FieldDef(string name, Type measureType, int[] dependencies, FieldFormula formula) {
			this.name = name;
			formulas = new Formula[1];
			formulas[0] = new Formula(dependencies, formula);
			val = (Unit)measureType.GetConstructor(new Type[0]).Invoke(null);
		}
		
		public FieldDef(string name, Type measureType, Formula[] formulas) {
			this.name = name;
			this.formulas = formulas;
			val = (Unit)measureType.GetConstructor(new Type[0]).Invoke(null);
		}
		
		public double Val {
			get { return val.Val; }
			set {
				val.Val = value;
				bValue = true;
			}
		}
		public double ConvertedVal {
			get { return val.ConvertedVal; }
			set {
				val.ConvertedVal = value;
				bValue = true;
			}
		}
		
		public Unit Unit {
			get { return val; }
			set {
				// A Hybrid keeps this field's unit type and display unit, its number taken as a
				// value in that display unit; any other unit replaces the field's unit with a
				// copy.
				if (value is Hybrid) {
					val.ConvertedVal = value.Val;	
				} else {
					val = value.Clone();
				}
				bValue = true;
			}
		}
		
		public string UnitName {
			get {
				return val.GetUnitName();	
			}
		}
	
		public bool Calculated {
			get { return calculated; }
			set { calculated = value; }
		}
		
		public string GetDisplayValue() {
			if (bValue)
				return val.DisplayValue;
			else
				return "";
		}
		public void SetDisplayVal(string s) { 
			// An empty string only lowers the flag; the old number stays in the unit.
			if (s.Length == 0) {
				bValue = false;
				return;
			}
			val.DisplayValue = s; 
			bValue = true;
		}
		
		public int GetUnitCount() {
			return val.GetUnitCount();
		}
		
		public string GetUnitName(int idx)
		{
			return val.GetUnitName(idx);
		}
		
		public void OnChangeMeasure(Object sender, EventArgs e) {
			IndexedMenuItem selectedMenuItem = (IndexedMenuItem)sender;
			// Only the display unit changes; the stored base value stays, so the same quantity is
			// shown converted.
			val.MsUnit = selectedMenuItem.Index;
			
		}
		
		public void Clear() {
			bValue = false;
			calculated = false;
		}
	}
}
