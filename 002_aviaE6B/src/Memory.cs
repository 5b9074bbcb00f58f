/*
 * Keeps up to ten values in a ring: Add stores a copy at the current slot and moves on,
 * overwriting the oldest once full, while Count stops at ten. Plain numbers are wrapped in a
 * Hybrid first.
 */
using System;
using System.Windows.Forms;

namespace aviaE6B
{
	public class Memory
	{
		private int nTotal = 0;
		private const int capacity = 10;
		private int current = 0;
		public Unit[] mem = new Unit[capacity];
		
		public void Add(double d) {
			Hybrid h = new Hybrid();
			h.Val = d;
			
			Add(h);
		}
		public void Add(Unit u) {
			mem[current] = u.Clone();
			current++;
			if (nTotal < capacity)
				nTotal = current;
			if (current >= capacity)
				current -= capacity;
		}
		public void FillCombo(ComboBox combo) {
			combo.Items.Clear();
			for (int i = 0; i < nTotal; i++) {
				combo.Items.Add(mem[i].DisplayValue);
				
			}
		}
		public String GetMem(int i) {
			return mem[i].DisplayValue + mem[i].GetUnitName();	
		}
		public Unit GetUnit(int i) {
			return mem[i].Clone();	
		}
		/// <summary>
		/// Returns the most recently added value in its display unit; with nothing added yet the
		/// slot is empty and this throws NullReferenceException.
		/// </summary>
		public double Recall() {
			int idx = current -1;
			if (idx < 0) idx = idx + capacity;
			return mem[idx].ConvertedVal;	
		}
		public int Count {
			get { return nTotal; }
		}
	}
}
