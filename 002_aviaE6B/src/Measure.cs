/*
 * Models quantities whose value is kept in one base unit and shown in a selectable display unit.
 * Each concrete class supplies a table of UnitDef entries whose first entry, with factor 1, is the
 * base unit, and measureUnit indexes that table. MultiplyUnit converts by a factor and
 * TemperatureUnit by a scale and an offset, while Time and Hybrid store the number unconverted.
 * DisplayValue rounds and formats the display value and parses typed text back into it, and Clone
 * lets fields and memory hold independent values.
 */
using System;

namespace aviaE6B
{
	/// <summary>
	/// Conversion is the multiplier from the base unit to this unit, or the offset for temperature;
	/// ConversionScale is read only by TemperatureUnit.
	/// </summary>
	class UnitDef
	{
		public String Name;
		public String FullName;
		public double Conversion;
		public double ConversionScale = 1;
		public UnitDef(String name, String fullName, double conversion, double conversionScale) { 
			Name = name;
			FullName = fullName;
			Conversion = conversion;
			ConversionScale = conversionScale;
		}
		public UnitDef(String name, String fullName, double conversion) : this( name, fullName, conversion, 1) { }
	}
	
	public abstract class Unit
	{
		/// <summary>
		/// Value in the base unit of the table; measureUnit is the index of the display unit.
		/// </summary>
		protected double val = 0;
		protected int measureUnit = 0;
		
		public Unit() {}
		
		public abstract double Val
		{
			get;
			set;
		}
		
		public abstract double ConvertedVal
		{
			get;
			set;
		}
		
		public string GetUnitName(int idx)
		{
			// An index outside the table throws IndexOutOfRangeException.
			return GetUnits()[idx].Name;
		}
		
		public string GetFullUnitName() {
			return GetFullUnitName(measureUnit);
		}
		
		public string GetFullUnitName(int idx)
		{
			return GetUnits()[idx].FullName;
		}
		
		public int GetUnitCount() {
			return GetUnits().Length;
		}
		
		internal abstract UnitDef[] GetUnits();
	
		public Unit Clone()
		{
			return (Unit)this.MemberwiseClone();
		}
		public virtual bool Compatible(Unit other)
		{
			// Matching needs the exact runtime type, so Distance and Altitude never match each
			// other.
			return other.GetType() == this.GetType();
		}
		
		public virtual String DisplayValue
		{
			get {
				// Rounded to one decimal in the display unit and formatted with the current
				// culture.
				return Math.Round(ConvertedVal, 1).ToString();
			}
			set {
				String s = value;
				if (value == "-") { ConvertedVal = 0; return; }
				// Lets partial input parse: "12." becomes "12", "05" or "0.5" loses one leading
				// zero, and "0." becomes "0".
				if (value.EndsWith(".")) { s = value.Substring(0, value.Length - 1);}
				if (s.StartsWith("0") && s != "0") { s = s.Substring(1, s.Length - 1);}
				// Parsing uses the current culture; an empty remainder, as from an input of ".",
				// throws FormatException.
				ConvertedVal = Convert.ToDouble(s);
			}
		}
		
		public String GetUnitName()
		{
			return GetUnitName(measureUnit);	
		}
		
		public int MsUnit {
			// Changing the display unit leaves the stored value alone: a Distance of 10 NM
			// switched to index 2 reads back about 18.52 km.
			get { return measureUnit; }
			set { 
				measureUnit = value; 
			}
		}
	}
	
	public abstract class MultiplyUnit: Unit {
		public MultiplyUnit() : base() { }
		public override double Val {
			get { return val; }
			set { val = value; }
		}
		public override double ConvertedVal {
			// For a Distance in statute miles, a stored 10 NM reads as 11.5 and setting 23 stores
			// 20 NM; factors written with an f suffix are float constants, so they carry float
			// rounding.
			get { return val * GetUnits()[measureUnit].Conversion; }
			set { val = value / GetUnits()[measureUnit].Conversion; }
		}
	}
	
	public abstract class TemperatureUnit : Unit
	{
		public TemperatureUnit() : base() { }
		public override double Val {
			get { return val; }
			set { val = value; }
		}
		public override double ConvertedVal {
			// Display equals base times scale plus offset: 100 °C in Fahrenheit reads 100 × 1.8 +
			// 32 = 212, and setting 32 °F stores 0 °C.
			get { return val * GetUnits()[measureUnit].ConversionScale + GetUnits()[measureUnit].Conversion; }
			set { val = (value - GetUnits()[measureUnit].Conversion) / GetUnits()[measureUnit].ConversionScale; }
		}
	}
	
	public class Weight:MultiplyUnit {
		UnitDef[] units = { new UnitDef("Lb", "Pounds",1), //Lbs
											    new UnitDef("Kg","Kilograms",0.45359239361006665)
											  };
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public Weight() : base()  { }
	}
	
	public class Moment : MultiplyUnit {
		UnitDef[] units = { new UnitDef("Lbm", "PoundsMeters",1), new UnitDef("Kgm", "Kgm",0.45359239361006665) };
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public Moment() : base()  { }
	}
	
	public class Distance:MultiplyUnit
	{
		/// <summary>
		/// Base unit is nautical miles; each factor is that unit's amount per nautical mile.
		/// </summary>
		UnitDef[] units = { new UnitDef("NM", "Nautical miles",1),
											  new UnitDef("SM", "Statute miles",1.15f),
											  new UnitDef("Km", "Kilometers",1.852f),
											  new UnitDef("M", "Meters",1852),
											  new UnitDef("Ft","Feet",6076.10009765625)
										  };
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public Distance() : base()  { }
	}

	public class Altitude:MultiplyUnit {
		/// <summary>
		/// Base unit is feet; each factor is that unit's amount per foot.
		/// </summary>
		UnitDef[] units = { new UnitDef("Ft","Feet",1),
											  new UnitDef("M", "Meters",0.3048f),
											  new UnitDef("NM", "Nautical miles",0.00016458f),
											  new UnitDef("Km", "Kilometers",0.0003048f),
											  new UnitDef("SM", "Statute miles",0.00018939f)
									 	  };
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public Altitude() : base()  { }
	}

	public class Arm : MultiplyUnit	{
		/// <summary>
		/// Base unit is inches; each factor is that unit's amount per inch.
		/// </summary>
		UnitDef[] units = { new UnitDef("Inch","Inches",1), 
											  new UnitDef("Ft", "Feet",0.08333333f),
											  new UnitDef("M", "Meters",0.0254f),
											  new UnitDef("CM", "Centimeters",2.54f)
									 	  };
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public Arm() : base()  { }
	}

	public class Bar : MultiplyUnit	{
		UnitDef[] units = { new UnitDef("Inch","Inches",1),
			                  new UnitDef("CM", "Centimeters",2.54f)
									 	  };
		internal override UnitDef[] GetUnits() {
			return units;
		}
		/// <summary>
		/// Shown to two decimals, and input goes through Single.Parse, so it carries float
		/// precision.
		/// </summary>
		public override String DisplayValue
		{
			get {
				return Math.Round(ConvertedVal, 2).ToString();
			}
			set {
				String s = value;
				if (value == "-") { ConvertedVal = 0; return;}
				if (value.EndsWith(".")) { s = value.Substring(0, value.Length - 1);}
				if (s.StartsWith("0") && s != "0") { s = s.Substring(1, s.Length - 1);}
				ConvertedVal = Single.Parse(s);
			}
		}
		public Bar() : base()  { }
	}
	
	public class Degrees : MultiplyUnit	{
		UnitDef[] units = { new UnitDef("Degrees","Degrees",1),
											    new UnitDef("Rad", "Radians",0.017453292519943295)
									 	  };
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public Degrees() : base()  { }
	}

	public class Time : Unit	{
		/// <summary>
		/// Both entries have factor 1 because Time ignores the table for conversion; the index only
		/// chooses HH:MM:SS text (0) or decimal hours (1), and the value is in hours.
		/// </summary>
		UnitDef[] units = { new UnitDef("HMS","HMS",1),
					new UnitDef("H", "Hours",1)
								};
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public override double Val {
			get { return val; }
			set { val = value; }
		}
		public override double ConvertedVal {
			get { return val; }
			set { val = value; }
		}
		public override String DisplayValue
		{
			get {
				// For 1.5 hours, time is 5400 seconds, giving 01:30:00.
				if (measureUnit != 0) return Math.Round(this.ConvertedVal, 2).ToString();
				// Rounding to whole seconds first lets values such as 1/3 hour or 1.99999 show as
				// 00:20:00 and 02:00:00 instead of 00:19:59 and 01:59:59.
				int time = (int)Math.Round(ConvertedVal * 3600);
				int h, m, s;
				h = time / 3600;
				m = time / 60 % 60;
				s = time % 60;
				return String.Format("{0:00}:{1:00}:{2:00}", h, m, s);
			}
			set {
				if (measureUnit == 0) {
					String[] d = value.Split(':');
					// Exactly three colon-separated parts are required, each an integer, so
					// "1:30:00" stores 1.5 hours while "1:30:00.5" throws FormatException.
					if (d == null || d.Length != 3)  throw new ApplicationException("Invalid format.Format required for HMS: HH:MM:SS");
					int h = 0, m = 0, s = 0;
					if (d.Length > 0) h = Int32.Parse(d[0]);
					if (d.Length > 1) m = Int32.Parse(d[1]);
					if (d.Length > 2) s = Int32.Parse(d[2]);
					Val = h + m / 60.0 + s / 3600.0;
				} else {
					// Decimal hours: unlike the other units, a lone "-" is not mapped to zero here
					// and throws FormatException.
					String s = value;
					if (value.EndsWith(".")) { s = value.Substring(0, value.Length - 1);}
					ConvertedVal = Single.Parse(s);
				}
			}
		}
		public Time() : base()  { }
	}

	public class Capacity : MultiplyUnit	{
		UnitDef[] units = { new UnitDef("GAL","Gallons",1),
						new UnitDef("LIT", "Liters",3.785f)
						};
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public Capacity() : base()  { }
	}
	
	public class Speed:MultiplyUnit	{
		UnitDef[] units = { new UnitDef("KTS", "Knots",1.0),
					new UnitDef("Kmph", "Kmph",1.852f),
					new UnitDef("Mph", "Mph",1.1507795f)
					};
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public Speed() : base()  { }
	}

	public class Temperature : TemperatureUnit {
		/// <summary>
		/// Celsius is the base; Conversion holds each unit's offset and ConversionScale its factor.
		/// </summary>
		UnitDef[] units = { new UnitDef("°C","°Celsius",0,1),
					new UnitDef("K", "Kelvin",273.15f, 1),
					new UnitDef("F", "Fahrenheit",32, 1.8f)
					};
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public override String DisplayValue
		{
			get {
				return Math.Round(ConvertedVal, 2).ToString();
			}
			set {
				String s = value;
				if (value == "-") { ConvertedVal = 0; return;}
				if (value.EndsWith(".")) { s = value.Substring(0, value.Length - 1);}
				if (s.StartsWith("0") && s != "0") { s = s.Substring(1, s.Length - 1);}
				ConvertedVal = Single.Parse(s);
			}
		}
		public Temperature() : base()  { }
	}
	/// <summary>
	/// A bare number with one unconverted unit; Compatible accepts any unit, and the FieldDef.Unit
	/// setter copies a Hybrid's number into the field's existing unit instead of replacing it.
	/// </summary>
	public class Hybrid: Unit	{
		UnitDef[] units = { new UnitDef("", "",1),};
		internal override UnitDef[] GetUnits() {
			return units;
		}
		public override bool Compatible(Unit other)
		{
			return true;
		}
		public override double Val {
			get { return val; }
			set { val = value; }
		}
		public override double ConvertedVal {
			get { return val; }
			set { val = value; }
		}
		public override String DisplayValue
		{
			get {
				return Math.Round(ConvertedVal, 2).ToString();
			}
			set {
				String s = value;
				if (value == "-") { ConvertedVal = 0; return;}
				if (value.EndsWith(".")) { s = value.Substring(0, value.Length - 1);}
				if (s.StartsWith("0") && s != "0") { s = s.Substring(1, s.Length - 1);}
				ConvertedVal = Single.Parse(s);
			}
		}
		public Hybrid() : base()  { }
	}
	
}
