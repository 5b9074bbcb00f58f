/*
 * Groups the fields of one calculation with the form that shows them, and links each field back to
 * its problem. UpdateFields spreads a change in one field through the fields' formulas until no
 * further field can be computed, and keeps a copy of the last computed value. The LastComputed
 * setter works the other way, placing a given unit value into the first field whose unit matches
 * and clearing all other fields.
 */
using System;

namespace aviaE6B
{
	public class ProblemDef
	{
		string name;
		FieldDef[] fields;
		ProblemFormBase form;
		private string fullDescription = "[Description]";
		private Unit lastComputed;
		public string Name {
			get { return name; }
		}
		public string FullDescription {
			get { return fullDescription; }
		}
		
		public FieldDef[] Fields {
			get { return fields; }
		}
		
		public ProblemFormBase Form {
			get { return form; }
		}
		
		public Unit LastComputed {
			get { return lastComputed; }
			set {
				lastComputed = value;
				// With fields [Distance, Speed, Time] and a Speed value, Distance and Time lose
				// their values and Speed takes it; null only stores the reference, and a Hybrid
				// matches the first field whatever its type.
				bool set = false;
				if (lastComputed != null)
					for (int i = 0; i < Fields.Length; i++) {
						if (!set)
							if (lastComputed.Compatible(Fields[i].Unit)) {
								Fields[i].Unit = lastComputed;
								set = true;
							} else {
								Fields[i].bValue = false;
							}
						else
							Fields[i].bValue = false; //do not let several values
					}
			}
		}
		
		public ProblemDef(string name, FieldDef[] fields, ProblemFormBase form)
		{
			this.name = name;
			this.form = form;
			this.fields = fields;
			if (fields != null) {
				foreach (FieldDef f in fields) {
					f.Problem = this;
				}
			}
		}
		public ProblemDef(string name, FieldDef[] fields, ProblemFormBase form, string fulldescr)
		{
			this.name = name;
			this.fullDescription = fulldescr;
			this.form = form;
			this.fields = fields;
			if (fields != null) {
				foreach (FieldDef f in fields) {
					f.Problem = this;
				}
			}
		}

		private int IndexFromField(FieldDef field)
		{
			for (int i = 0; i < Fields.Length; i++)
				if (Fields[i] == field)
					return i;
			return -1;
		}
		/// <summary>
		/// nField is the index of the changed field. updated holds the indexes settled in this
		/// call, starting with nField; each pass walks the fields from last to first and computes
		/// any unsettled field, which then joins updated and can feed others. Each index joins at
		/// most once, so the array never overflows, and the loop stops after a pass that computes
		/// nothing.
		/// </summary>
		public void UpdateFields(int nField)
		{
			bool bStable = false;
			int nUpdated = 1;
			int[] updated = new int[Fields.Length];
			updated[0] = nField;
			while (bStable == false) {
				bStable = true;
				for (int i = Fields.Length - 1; i >= 0; i--) {
					if (ArrayContains(updated, i, nUpdated) == false) {
						if (Fields[i].Formulas == null)	
							continue;
						foreach (FieldDef.Formula f in Fields[i].Formulas) {
							// Only formulas fed by at least one settled field run, so values
							// unrelated to the change are left alone.
							if (!ArrayContains(updated, f.Dependencies, nUpdated)) 
								continue;
							double[] vals = new double[f.Dependencies.Length];
							// If any dependency has no value, this formula is passed over and the
							// next one is tried.
							bool ok = true;
							for (int t=0; t<vals.Length; t++) {
								if (Fields[f.Dependencies[t]].HasValue) {
									vals[t] = Fields[f.Dependencies[t]].Val;
								} else {
									ok = false;
								}
							}
							if (ok) {
								bStable = false;
								updated[nUpdated] = i;
								nUpdated++;
								// A field already holding the same value still counts as settled,
								// but keeps its Calculated flag and does not become lastComputed.
								if (Fields[i].HasValue && Fields[i].Val == f.formula(vals))
									break;
								Fields[i].Val = f.formula(vals);
								// The exception leaves fields computed earlier in this call with
								// their new values.
								if (Double.IsInfinity(Fields[i].Val)) {
									Fields[i].bValue = false;
									throw new ApplicationException("Error: Division by 0!");
								}
								// A NaN result lowers the flag, yet processing continues and the
								// field is still marked Calculated and recorded below.
								if (Double.IsNaN(Fields[i].Val)) {
									Fields[i].bValue = false;
								}
								// Formulas report out-of-range inputs as negative codes;
								// truncation maps any result in (-502, -501], such as -501.4, to
								// code -501.
								int code = (int)Fields[i].Val;
								switch (code) {
										case -501: Fields[i].bValue = false; throw new ApplicationException("Wind speed must be a positive value!"); 
										case -502: Fields[i].bValue = false; throw new ApplicationException("Wind speed too big!(WSPD < 200)"); 
										case -503: Fields[i].bValue = false; throw new ApplicationException("True air speed too small! (TAS > 30)");  
										case -504: Fields[i].bValue = false; throw new ApplicationException("True air speed too big! (TAS < 500)"); 
										case -505: Fields[i].bValue = false; throw new ApplicationException("True air speed too small! (TAS > WSPD)");  
									
										case -601: Fields[i].bValue = false; throw new ApplicationException("IALT too small! (IALT > -200)");  
										case -602: Fields[i].bValue = false; throw new ApplicationException("IALT too big! (IALT < 15000)");  
										case -603: Fields[i].bValue = false; throw new ApplicationException("BARO too small! (BARO > 18)");  
										case -604: Fields[i].bValue = false; throw new ApplicationException("BARO too big! (BARO < 31)");  
										case -605: Fields[i].bValue = false; throw new ApplicationException("Temperature too small! (T > -50)");  
										case -606: Fields[i].bValue = false; throw new ApplicationException("Temperature too big! (T < 50)");  
										case -607: Fields[i].bValue = false; throw new ApplicationException("PALT too small! (PALT > -200)");  
										case -608: Fields[i].bValue = false; throw new ApplicationException("PALT too big! (PALT < 15000)");  
										
										case -701: Fields[i].bValue = false; throw new ApplicationException("CAS too small! (CAS > 30)"); 
										case -702: Fields[i].bValue = false; throw new ApplicationException("CAS too big! (CAS < 500)"); 
										case -801: Fields[i].bValue = false; throw new ApplicationException("GS too small! (GS > 10)"); 
										case -802: Fields[i].bValue = false; throw new ApplicationException("GS too big! (GS < 600)"); 
								}
								Fields[i].Calculated = true;
								// Keeps a copy, which a later failed formula cannot overwrite, and
								// skips the clearing done by the LastComputed setter.
								lastComputed = Fields[i].Unit.Clone();
								break;
							}
						}
					}
				}
			}
		}
		
		static bool ArrayContains(int[] array, int val, int len) {
			// Only the first len entries are searched, since the unused rest of the array holds
			// zeros that would match index 0.
			for (int i=0; i<len; i++)
				if (array[i] == val)
					return true;
			return false;
		}
		
		static bool ArrayContains(int[] array, int[] val, int len) {
			// True when any index in val is among the first len entries.
			for (int i=0; i<val.Length;i++)
				if (ArrayContains(array, val[i],len))
					return true;
			return false;
		}
	}
}
