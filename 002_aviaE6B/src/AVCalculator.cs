/*
 * Builds the main window of a flight computer: a menu of 16 named problems, each a ProblemDef
 * holding FieldDef entries whose FieldFormula delegates compute a value from a double[] of other
 * fields. The constructor creates two hidden helper forms: ProblemForm for field problems and
 * ArmForm for WT/ARM/MOM. It then fills problems and lays out one button per problem. Clicking a
 * button hands that ProblemDef to its form's SetFields, shows the form and hides this window. The
 * static formulas return either a number or a negative code (-501 to -802) when an input fails a
 * range check, while some out-of-range values only raise a MessageBox. On load a Support check may
 * ask for registration or exit the application.
 */
namespace aviaE6B
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	
	public class AVCalculator : System.Windows.Forms.Form
	{		
		/// <summary>
		/// Static delegates around the four two-operand helpers below. Each reads only val[0] and
		/// val[1], so a shorter array throws IndexOutOfRangeException. Div follows double rules, so
		/// a zero divisor gives infinity or NaN rather than an exception.
		/// </summary>
		private static FieldDef.FieldFormula sum = new FieldDef.FieldFormula(SumFunc2);
		private static FieldDef.FieldFormula diff = new FieldDef.FieldFormula(Diff);
		private static FieldDef.FieldFormula mul = new FieldDef.FieldFormula(Mul);
		private static FieldDef.FieldFormula div = new FieldDef.FieldFormula(Div);
		private ProblemForm problemForm;
		private ArmForm armForm;
		public string Question;
		public string AdditionalImagePath;
		private System.Windows.Forms.PictureBox pictureBox1;
		public bool dependent;
		private System.Windows.Forms.PictureBox pictureBox2;
		private System.Windows.Forms.Panel ControlPanel;
		public string picturesstr;

		public ProblemDef[] problems;

		public Memory mem = new Memory();
		
		private static double SumFunc2(double[] val)
		{
			return val[0]+val[1];
		}
		
		private static double Diff(double[] val)
		{
			return val[0]-val[1];
		}
		
		private static double Mul(double[] val)
		{
			return val[0]*val[1];
		}
		
		private static double Div(double[] val)
		{
			return val[0]/val[1];
		}

		/// <summary>
		/// The distance, time and fuel helpers are plain products or quotients of val[0] and
		/// val[1]; which fields feed them is set by the index lists in the constructor. For
		/// example, val[0] 120 and val[1] 1.5 give 180 here.
		/// </summary>
		private static double DistanceFromTime(double[] val)
		{
			return val[0]*val[1];
		}

		private static double SpeedFromDistanceTime(double[] val)
		{
			return val[0]/val[1];
		}

		private static double FPHFromTimeFuel(double[] val)
		{
			return val[0]/val[1];
		}

		private static double TimeFromDistanceSpeed(double[] val)
		{
			return val[0]/val[1];
		}

		private static double TimeFromFuel(double[] val)
		{
			return val[0]/val[1];
		}

		private static double FuelFromTime(double[] val)
		{
			return val[0]*val[1];
		}

		/// <summary>
		/// Returns its single input unchanged; the constructor pairs it only with one-element index
		/// lists for the plain input fields.
		/// </summary>
		private static double DefaultVal(double[] val)
		{
			return val[0];
		}
		/// <summary>
		/// Ground speed from wind direction, wind speed, course and TAS in val[0..3], with angles
		/// in degrees. The cross-course wind part sets the heading offset through Asin, and GS is
		/// the along-course wind part plus TAS times the cosine of that offset. Unlike HDGGS_HDG
		/// there are no range checks, so when WSPD times the sine exceeds TAS, Math.Asin returns
		/// NaN and so does the result.
		/// </summary>
		private static double HDGGS_GS(double[] val)
		{
			double WDIR=val[0];
			double WSPD=val[1];
			double CRS=val[2];
			double TAS=val[3];
			double COURSE;
			double ALPHA;
			double SSIN;
			double HDGleft;
			
			COURSE=CRS*Math.PI/180;
			ALPHA=WDIR*Math.PI/180;
			SSIN=(WSPD*Math.Sin(-COURSE+ALPHA+Math.PI))/TAS;
			HDGleft=Math.Asin(SSIN);
			// Example: WDIR 90, WSPD 20, CRS 0, TAS 100 give SSIN -0.2 and an offset of about
			// -11.54 degrees, so GS = 0 + 100*cos(11.54°) ≈ 97.98. With WDIR 0 instead, GS = 100 -
			// 20 = 80.
			return (WSPD*Math.Cos(-COURSE+ALPHA+Math.PI)+TAS*Math.Cos(HDGleft));
		}

		/// <summary>
		/// Heading for the same inputs as HDGGS_GS. Checks run in order and the first failure
		/// returns its code instead of a heading: -501 for WSPD below 0, -502 above 200, -503 for
		/// TAS below 30, -504 above 500, and -505 when WSPD is not below TAS. The last check keeps
		/// |SSIN| below 1, so Math.Asin always gets a valid argument.
		/// </summary>
		private static double HDGGS_HDG(double[] val)
		{
			double WDIR=val[0];
			double WSPD=val[1];
			double CRS=val[2];
			double TAS=val[3];
			double COURSE;
			double ALPHA;
			double SSIN;
			double HDGleft;
			double HDGtemp;
			
 
			if (WSPD<0)
				return -501;

			if (WSPD>200)
	
			return -502;

			if (TAS<30)
				return -503;

			if (TAS>500)
				return -504;

			if (WSPD>=TAS)
				return -505;
			COURSE=CRS*Math.PI/180;
			ALPHA=WDIR*Math.PI/180;
			// Course 0 with wind from 0 or 180 lies along the course, so the heading is returned
			// as 0 without the trigonometry.
			if((COURSE==0)&&((WDIR==0)||(WDIR==180)))
			{
				return 0;
			}
			SSIN=(WSPD*Math.Sin(-COURSE+ALPHA+Math.PI))/TAS;
			HDGleft=Math.Asin(SSIN);
			HDGtemp=HDGleft*180/Math.PI;
			// Heading is CRS minus the offset, wrapped once into range. With CRS 350 and an offset
			// of -15 the sum 365 becomes 5; with CRS 5 and an offset of 15 the -10 becomes 350. A
			// value of exactly 360 is not wrapped.
			if((-HDGtemp+CRS)>360)
			{
				return -HDGtemp+CRS-360;
			}
			else if((-HDGtemp+CRS)<0)
			{
				return -HDGtemp+CRS+360;
			}
			return -HDGtemp+CRS;
 
		}
		/// <summary>
		/// Crosswind is WSPD times the sine of WDIR minus RWY. With WDIR 240, RWY 210 and WSPD 20
		/// the angle is 30 degrees and X-WIND is 10; wind from the other side of the runway gives a
		/// negative value. WSPD outside 0..200 returns -501 or -502.
		/// </summary>
		private static double XHWIND_X(double[] val)
		{
			double WDIR=val[0];
			double WSPD=val[1];
			double RWY=val[2];
			if (WSPD<0)
				return -501;

			if (WSPD>200)
				return -502;
			double A=WDIR-RWY;
			double ALPHA=A*Math.PI/180;

			double XWIND=WSPD*Math.Sin(ALPHA);
			return XWIND;
		}
		/// <summary>
		/// Headwind is WSPD times the cosine of the same angle, so the example above gives about
		/// 17.32, and wind from behind gives a negative value. This method has no range checks of
		/// its own.
		/// </summary>
		private static double XHWIND_Y(double[] val)
		{
			double WDIR=val[0];
			double WSPD=val[1];
			double RWY=val[2];
			double A=WDIR-RWY;
			double ALPHA=A*Math.PI/180;
			double HWIND=WSPD*Math.Cos(ALPHA);
			return HWIND;
		}
		/// <summary>
		/// Example: IALT 1000 and BARO 30.92 give a correction of about -912.5, so PALT ≈ 87.5; a
		/// BARO below 29.92 gives a positive correction instead.
		/// </summary>
		private static double PDALT_PALT(double[] val)
		{
			double PALT,CORRECTION;
			double IALT=val[0];
			double BARO=val[1];

			if (IALT<-200)
				return -601;

			if (IALT>15000)
				return -602;

			if (BARO<18)
				return -603;

			if(BARO>31)
				return -604;

			// The correction is 0 when BARO equals 29.921260833740234, and then PALT = IALT.
			// Inputs outside the ranges return codes -601 to -604. A result outside -200..15000
			// only shows a warning and is still returned.
			CORRECTION=145442.203125*(1-Math.Pow(BARO/29.921260833740234,0.19026100635528564));
			PALT=IALT+CORRECTION;

			if (PALT<-200)
				MessageBox.Show("P-ALT should be bigger than -200!");

			if (PALT>15000)
				MessageBox.Show("P-ALT should be smaller than 15000!");
			return PALT;
		}
		/// <summary>
		/// Density altitude from temperature val[0] and PALT val[1]; IT outside -50..50 returns
		/// -605 or -606. B is divided by IT+273.15: at PALT 0 and IT 15 the ratio is 1 and DALT
		/// equals PALT, while at IT 25 the ratio is about 0.9665 and DALT ≈ 1161. Results outside
		/// -200..15000 only warn, and only when PALT is at most 15000.
		/// </summary>
		private static double PDALT_DALT(double[] val)
		{
			double DALT;
			double IT=val[0];
			double PALT=val[1];

			if(IT<-50)
				return -605;

			if (IT>50)
				return -606;
			double B=288.15-0.0019811999518424273*PALT;

			DALT=PALT+(288.1499938964844-PALT*0.0019812)/0.0019812*(1-Math.Pow(B/(IT+273.15),0.234969));
			if(PALT<=15000)
			{
				if(DALT>15000)
					MessageBox.Show("D-ALT should be smaller than 15000!");

				if(DALT<-200)
					MessageBox.Show("D-ALT should be bigger than -200!");
			}

			return DALT;

		}
		/// <summary>
		/// Same formula as PDALT_DALT, but IT first drops by VEL²/7592 with VEL taken from val[2];
		/// VEL 150 lowers it by about 2.96. There are no -605/-606 temperature checks here.
		/// </summary>
		private static double ACTTAS_DALT(double[] val)
		{
			double DALT;
			double IT=val[0];
			double PALT=val[1];
			double VEL=val[2];
			IT-=Math.Pow(VEL,2)/7592;

			double B=288.15-0.0019811999518424273*PALT;

			DALT=PALT+(288.1499938964844-PALT*0.0019812)/0.0019812*(1-Math.Pow(B/(IT+273.15),0.234969));
			if(PALT<=15000)
			{
				if(DALT>15000)
					MessageBox.Show("D-ALT should be smaller than 15000!");

				if(DALT<-200)
					MessageBox.Show("D-ALT should be bigger than -200!");
			}
			return DALT;
		}
		/// <summary>
		/// TAS from PALT val[0] and CAS val[1] by a factor that depends only on PALT; no
		/// temperature is read. Below PALT 36089.23828125 the power-law branch applies, and at or
		/// above it the exponential one. At PALT 0 TAS equals CAS; at 10000 the factor is about
		/// 1.1637, so CAS 100 gives TAS ≈ 116.4. CAS outside 30..500 returns -701 or -702.
		/// </summary>
		private static double PLANTAS_TAS(double[] val)
		{
			double PALT=val[0];
			double CAS=val[1];

			if (CAS<30)
				return -701;

			if (CAS>500)
				return -702;
			if(PALT<36089.23828125)
				return CAS*Math.Pow(1/Math.Pow(1-0.000006875585556030273*PALT,4.2558797),0.5);
			else
				return CAS*Math.Pow(1/(0.2970755994319916*Math.Exp(-0.000048063459396362305*(PALT-36089.23828125))),0.5);


		}
		/// <summary>
		/// Mach is TAS val[1] over 38.96785 times the square root of IT+273.15, with IT from
		/// val[0]. At IT 15 the divisor is about 661.5, so TAS 150 gives about 0.227. TAS outside
		/// 30..500 only warns and the value is still returned, and IT is not range-checked.
		/// </summary>
		private static double PLANTAS_M(double[] val)
		{
			double IT=val[0];
			double TAS=val[1];
			
			if (TAS<30)
				MessageBox.Show("TAS must be bigger than 30!");

			if (TAS>500)
				MessageBox.Show("TAS must be smaller than 500!");
			return TAS/(38.96785354614258*Math.Sqrt(IT+273.15));
			
		}
		/// <summary>
		/// Same Mach as PLANTAS_M, but after the TAS warnings it returns -605 or -606 for IT
		/// outside -50..50.
		/// </summary>
		private static double PLANM_M(double[] val)
		{
			double IT=val[0];
			double TAS=val[1];

			if (TAS<30)
				MessageBox.Show("TAS must be bigger than 30!");

			if (TAS>500)
				MessageBox.Show("TAS must be smaller than 500!");
			if(IT<-50)
				return -605;

			if (IT>50)
				return -606;
			double A=38.967854*Math.Sqrt(IT+273.15);
			return TAS/A;
			
		}
 
		/// <summary>
		/// Inverse of PLANM_M: TAS is M times 38.967854·√(IT+273.15), so M 0.5 at IT 15 gives about
		/// 330.7. IT is checked first, and the TAS range only warns after the value is computed.
		/// </summary>
		private static double PLANM_TAS(double[] val)
		{
			double IT=val[0];
			double M=val[1];
			double TAS;
			if(IT<-50)
				return -605;

			if (IT>50)
				return -606;
			double A=38.967854*Math.Sqrt(IT+273.15);
			TAS=M*A;

			if (TAS<30)
				MessageBox.Show("TAS must be bigger than 30!");

			if (TAS>500)
				MessageBox.Show("TAS must be smaller than 500!");
			return TAS;

		}

		/// <summary>
		/// Mach with the temperature lowered by TAS²/7592 before the square root, as in
		/// ACTTAS_DALT; val[1] serves both for that drop and as TAS. For example, IT 15 and TAS
		/// 322.77 lower IT to about 1.28 and give M ≈ 0.50.
		/// </summary>
		private static double ACTUAL_M(double[] val)
		{
			double IT=val[0];

			IT-=Math.Pow(val[1],2)/7592;
			double TAS=val[1];
			if (TAS<30)
				MessageBox.Show("TAS must be bigger than 30!");

			if (TAS>500)
				MessageBox.Show("TAS must be smaller than 500!");
			double A=38.967854*Math.Sqrt(IT+273.15);
			return TAS/A;
		}
		/// <summary>
		/// Closed-form inverse of ACTUAL_M. Substituting the lowered temperature and squaring gives
		/// TAS²(1 + M²·1518.493645/7592) = M²·1518.493645·(IT+273.15), where 1518.493645 is
		/// 38.967854 squared. With M 0.5 and IT 15 that is √(109388.5/1.05) ≈ 322.8, which ACTUAL_M
		/// maps back to 0.5.
		/// </summary>
		private static double ACTUAL_TAS(double[] val)
		{
			double IT=val[0];
			double M=val[1];

			double TAS=Math.Sqrt(Math.Pow(M,2)*(1518.493645*(IT+273.15))/(1+Math.Pow(M,2)*1518.493645/7592));
			if (TAS<30)
				MessageBox.Show("TAS must be bigger than 30!");
			if (TAS>500)
				MessageBox.Show("TAS must be smaller than 500!");
			return TAS;
		}
		/// <summary>
		/// WSPD outside 0..200 returns -501 or -502 before the GS checks run. Example: WDIR 0, CRS
		/// 0, WSPD 20 and GS 100 make WINDANGLE -π, so TAS = √(10000+400+4000) = 120. The warning
		/// shows whenever the result does not exceed WSPD, but the value is still returned.
		/// </summary>
		private static double REQTAS_TAS(double[] val)
		{
			double WDIR=val[0];
			double WSPD=val[1];
			double RCRS=val[2];
			double GS=val[3];
			double WDIRrad;
			double ALPHA;
			double WINDANGLE;
			double TAS;
			if (WSPD<0)
				return -501;

			if (WSPD>200)
				return -502;

			if (GS<10)
				return -801;

			if (GS>600)
				return -802;
			
			WDIRrad=WDIR*Math.PI/180;
			ALPHA=RCRS*Math.PI/180;
			WINDANGLE=ALPHA-WDIRrad-Math.PI;
			// The TAS vector is the ground vector less the wind vector, so calm wind and wind along
			// the course give a TAS too. GS is the ground speed from field 3, limited to 10..600
			// (codes -801, -802).
			TAS=Math.Sqrt(GS*GS+WSPD*WSPD-2*GS*WSPD*Math.Cos(WINDANGLE));
			if(TAS<=WSPD)
				MessageBox.Show("TAS should be bigger than WSPD!");
			return TAS;

		}
		/// <summary>
		/// Same heading steps and single wrap as HDGGS_HDG, with RCRS as the course. It returns no
		/// codes: TAS outside 30..500 only warns and WSPD is not checked, so if WSPD times the sine
		/// exceeds TAS, Math.Asin yields NaN. REQ TAS lists index 4 for its TAS input, the position
		/// of that problem's computed TAS field.
		/// </summary>
		private static double REQTAS_HDG(double[] val)
		{
			double WDIR=val[0];
			double WSPD=val[1];
			double RCRS=val[2];
			double TAS=val[3];
			double WDIRrad;
			double ALPHA;
			double SSIN;
			double HDGleft;
			double HDGtemp;

			if (TAS<30)
				MessageBox.Show("TAS must be bigger than 30!");

			if (TAS>500)
				MessageBox.Show("TAS must be smaller than 500!");
						
			WDIRrad=WDIR*Math.PI/180;
			ALPHA=RCRS*Math.PI/180;
			if ((ALPHA==0)&&((WDIR==0)||(WDIR==180)))
			{
				return 0;
			}
			SSIN=(WSPD*Math.Sin(-ALPHA+WDIRrad+Math.PI))/TAS;
			HDGleft=Math.Asin(SSIN);
			HDGtemp=HDGleft*180/Math.PI;
			if((-HDGtemp+RCRS)>360)
			{
				return -HDGtemp+RCRS-360;
			}
			else if((-HDGtemp+RCRS)<0)
			{
				return -HDGtemp+RCRS+360;
			}
			return -HDGtemp+RCRS;
		}
		/// <summary>
		/// Inverse of PLANTAS_TAS with h as PALT: it divides by the same altitude factor, so TAS
		/// 116.4 at 10000 gives CAS ≈ 100. There are no range checks.
		/// </summary>
		private static double REQCAS_CAS(double[] val)
		{
			double h=val[0];
			double TAS=val[1];
			if(h<36089.23828125)

				return TAS/Math.Pow(1/Math.Pow(1-0.000006875585556030273*h,4.2558797),0.5);
			else
				return TAS/Math.Pow(1/(0.2970755994319916*Math.Exp(-0.000048063459396362305*(h-36089.23828125))),0.5);
		}

		/// <summary>
		/// Builds the window from the arguments Main passes. dep 1 sets dependent, which later adds
		/// the image menus to both forms, and a null pictures becomes "". InitializeComponent runs
		/// first because it creates pictureBox1 and ControlPanel, which later steps use.
		/// </summary>
		public AVCalculator(string s,string path, string pictures,int dep)
		{
			if (dep==1)
				dependent=true;
			else
				dependent=false;
			Question=s;
			AdditionalImagePath=path;
			if(pictures==null)
				picturesstr="";
			else
				picturesstr=pictures;
			InitializeComponent();
			Closing +=new System.ComponentModel.CancelEventHandler(AVCalculator_Closing);
			// Both helper forms receive this calculator and are created hidden before problems is
			// filled, because each ProblemDef takes the form that OnProblem later shows.
			problemForm=new ProblemForm(this);
			problemForm.Hide();
			armForm=new ArmForm(this);
			armForm.Hide();
			// Read as positions in the same field array, each index list matches its formula's
			// parameter order: in HDG/GS, HDG lists {0,1,3,2}, giving WDIR, WSPD, CRS and TAS as
			// HDGGS_HDG reads them. Plain inputs list only their own position, use DefaultVal and
			// are black; computed fields are dark blue. WT/ARM/MOM has null fields and uses
			// armForm. Array order is button order, and index 8 starts the second column.
			problems=new ProblemDef[]{
									 new ProblemDef("DIST FLN",new FieldDef[]{
																				new FieldDef("GS",typeof(Speed),new int[]{2,1}, new FieldDef.FieldFormula(SpeedFromDistanceTime),Color.Black),
																				new FieldDef("Time",typeof(Time),new int[]{2,0}, new FieldDef.FieldFormula(TimeFromDistanceSpeed),Color.Black),
																				new FieldDef("Distance",typeof(Distance),new int[]{0,1}, new FieldDef.FieldFormula(DistanceFromTime),Color.Black)},
																				problemForm,"[Distance Flown]"),
									new ProblemDef("LEG TIME",new FieldDef[]{
																				new FieldDef("Distance",typeof(Distance),new int[]{1,2}, new FieldDef.FieldFormula(DistanceFromTime),Color.Black),
																				new FieldDef("GS",typeof(Speed),new int[]{0,2}, new FieldDef.FieldFormula(SpeedFromDistanceTime),Color.Black),
																				new FieldDef("Time",typeof(Time),new int[]{0,1}, new FieldDef.FieldFormula(TimeFromDistanceSpeed),Color.Black)},
																				problemForm),
									new ProblemDef("ENDUR",new FieldDef[]{
																				new FieldDef("Fuel",typeof(Capacity),new int[]{1,2}, new FieldDef.FieldFormula(FuelFromTime),Color.Black),
																				new FieldDef("FPH",typeof(Capacity),new int[]{0,2}, new FieldDef.FieldFormula(FPHFromTimeFuel),Color.Black),
																				new FieldDef("Time",typeof(Time),new int[]{0,1}, new FieldDef.FieldFormula(TimeFromFuel),Color.Black)},
									problemForm,"[Endurance]"),

									new ProblemDef("FPH",new FieldDef[]{
																				new FieldDef("Fuel",typeof(Capacity),new int[]{1,2}, new FieldDef.FieldFormula(FuelFromTime),Color.Black),
																				new FieldDef("Time",typeof(Time),new int[]{0,2}, new FieldDef.FieldFormula(TimeFromFuel),Color.Black),
																				new FieldDef("FPH",typeof(Capacity),new int[]{0,1}, new FieldDef.FieldFormula(FPHFromTimeFuel),Color.Black)},
									problemForm,"[Fuel per Hour]"),

									new ProblemDef("FUEL REQ",new FieldDef[]{
																				new FieldDef("Time",typeof(Time),new int[]{2,1}, new FieldDef.FieldFormula(TimeFromFuel),Color.Black),
																				new FieldDef("FPH",typeof(Capacity),new int[]{2,0}, new FieldDef.FieldFormula(FPHFromTimeFuel),Color.Black),
																				new FieldDef("Fuel",typeof(Capacity),new int[]{0,1}, new FieldDef.FieldFormula(FuelFromTime),Color.Black)},
								problemForm,"[Fuel Required]"),

								new ProblemDef("GS",new FieldDef[]{
																				new FieldDef("Distance",typeof(Distance),new int[]{1,2}, new FieldDef.FieldFormula(DistanceFromTime),Color.Black),
																				new FieldDef("Time",typeof(Time),new int[]{0,2}, new FieldDef.FieldFormula(TimeFromDistanceSpeed),Color.Black),
																				new FieldDef("GS",typeof(Speed),new int[]{0,1}, new FieldDef.FieldFormula(SpeedFromDistanceTime),Color.Black)},
			problemForm,"[Ground Speed]"),

			new ProblemDef("HDG/GS",new FieldDef[]{
                                                                               new FieldDef("WDIR",typeof(Degrees),new int[]{0}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
                                                                               new FieldDef("WSPD",typeof(Speed),new int[]{1}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
                                                                               new FieldDef("TAS",typeof(Speed),new int[]{2}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
                                                                               new FieldDef("CRS",typeof(Degrees),new int[]{3}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
                                                                               new FieldDef("GS",typeof(Speed),new int[]{0,1,3,2,5}, new FieldDef.FieldFormula(HDGGS_GS),Color.DarkBlue),
                                                                               new FieldDef("HDG",typeof(Degrees),new int[]{0,1,3,2}, new FieldDef.FieldFormula(HDGGS_HDG),Color.DarkBlue)},

			problemForm,"[Headind and Ground Speed]"),

			new ProblemDef("X/H - WIND",new FieldDef[]{
																				new FieldDef("WDIR",typeof(Degrees),new int[]{0}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("WSPD",typeof(Speed),new int[]{1}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("RWY",typeof(Degrees),new int[]{2}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("X-WIND",typeof(Speed),new int[]{0,1,2}, new FieldDef.FieldFormula(XHWIND_X),Color.DarkBlue),
																				new FieldDef("H-WIND",typeof(Speed),new int[]{0,1,2,3}, new FieldDef.FieldFormula(XHWIND_Y),Color.DarkBlue)},

            problemForm,"[Corsswind, Heading and Tailwind]"),
			new ProblemDef("WT/ARM/MOM",null,
			armForm),

			new ProblemDef("P-D/ALT",new FieldDef[]{
																				new FieldDef("IALT",typeof(Altitude),new int[]{0}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("BARO",typeof(Bar),new int[]{1}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("T",typeof(Temperature),new int[]{2}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("P-ALT",typeof(Altitude),new int[]{0,1}, new FieldDef.FieldFormula(PDALT_PALT),Color.DarkBlue),
																				new FieldDef("D-ALT",typeof(Altitude),new int[]{2,3}, new FieldDef.FieldFormula(PDALT_DALT),Color.DarkBlue)},
						problemForm,"[Presure and Density Altitude]"),
			new ProblemDef("PLAN TAS",new FieldDef[]{
																				new FieldDef("P-ALT",typeof(Altitude),new int[]{0}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("T",typeof(Temperature),new int[]{1}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("CAS",typeof(Speed),new int[]{2}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("TAS",typeof(Speed),new int[]{0,2}, new FieldDef.FieldFormula(PLANTAS_TAS),Color.DarkBlue),
																				new FieldDef("M",typeof(Hybrid),new int[]{1,3}, new FieldDef.FieldFormula(PLANTAS_M),Color.DarkBlue),
																				new FieldDef("D-ALT",typeof(Altitude),new int[]{1,0}, new FieldDef.FieldFormula(PDALT_DALT),Color.DarkBlue)},
						problemForm,"[Planned True Airspeed]"),
			new ProblemDef("ACT TAS",new FieldDef[]{
																				new FieldDef("P-ALT",typeof(Altitude),new int[]{0}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("IT",typeof(Temperature),new int[]{1}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("CAS",typeof(Speed),new int[]{2}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("TAS",typeof(Speed),new int[]{0,2}, new FieldDef.FieldFormula(PLANTAS_TAS),Color.DarkBlue),
																				new FieldDef("M",typeof(Hybrid),new int[]{1,3}, new FieldDef.FieldFormula(PLANTAS_M),Color.DarkBlue),
																				new FieldDef("D-ALT",typeof(Altitude),new int[]{1,0,3}, new FieldDef.FieldFormula(ACTTAS_DALT),Color.DarkBlue)},
						problemForm,"[Actual True Airspeed]"),

			new ProblemDef("PLAN M#",new FieldDef[]{
																				new FieldDef("T",typeof(Temperature),new int[]{0}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("TAS",typeof(Speed),new int[]{0,2}, new FieldDef.FieldFormula(PLANM_TAS),Color.DarkBlue),
																				new FieldDef("M",typeof(Hybrid),new int[]{0,1}, new FieldDef.FieldFormula(PLANM_M),Color.DarkBlue)},
						problemForm,"[Flight Plan Mach Number]"),
			new ProblemDef("ACT M#",new FieldDef[]{
																				new FieldDef("IT",typeof(Temperature),new int[]{0}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("TAS",typeof(Speed),new int[]{0,2}, new FieldDef.FieldFormula(ACTUAL_TAS),Color.DarkBlue),
																				new FieldDef("M",typeof(Hybrid),new int[]{0,1}, new FieldDef.FieldFormula(ACTUAL_M),Color.DarkBlue)},
						problemForm,"[Actual Mach Number]"),

             new ProblemDef("REQ TAS",new FieldDef[]{
																				new FieldDef("WDIR",typeof(Degrees),new int[]{0}, new FieldDef.FieldFormula(DefaultVal),Color.Black),	
																				new FieldDef("WSPD",typeof(Speed),new int[]{1}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("CRS",typeof(Degrees),new int[]{2}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("GS",typeof(Speed),new int[]{3}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("TAS",typeof(Speed),new int[]{0,1,2,3}, new FieldDef.FieldFormula(REQTAS_TAS),Color.DarkBlue),
																				new FieldDef("HDG",typeof(Degrees),new int[]{0,1,2,4}, new FieldDef.FieldFormula(REQTAS_HDG),Color.DarkBlue)},
						problemForm,"[Required True Airspeed]"),
			new ProblemDef("REQ CAS",new FieldDef[]{
																				new FieldDef("P-ALT",typeof(Altitude),new int[]{0}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("T",typeof(Temperature),new int[]{1}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("TAS",typeof(Speed),new int[]{2}, new FieldDef.FieldFormula(DefaultVal),Color.Black),
																				new FieldDef("CAS",typeof(Speed),new int[]{0,2,4}, new FieldDef.FieldFormula(REQCAS_CAS),Color.DarkBlue),
																				new FieldDef("M",typeof(Hybrid),new int[]{1,2}, new FieldDef.FieldFormula(PLANTAS_M),Color.DarkBlue),
																				new FieldDef("D-ALT",typeof(Altitude),new int[]{1,0}, new FieldDef.FieldFormula(PDALT_DALT),Color.DarkBlue)},
						problemForm,"[Required Calibrated Airspeed]")

									 };	
			// pictureBox1 sits inside ControlPanel; sending it back keeps the problem buttons
			// added next above this background image.
			pictureBox1.SendToBack();

			InitProblemLabels();
			problemForm.AddOpMenus();
			if(dependent)
				problemForm.AddOpMenusImg();
			armForm.AddOpMenus();
			if(dependent)
				armForm.AddOpMenusImg();

 
		}
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		/// <summary>
		/// Places the control at x, y with size w, h inside ControlPanel; the BringToFront after
		/// Add keeps it above pictureBox1 there.
		/// </summary>
		private void AddResizePanel(Control panel,int x,int y,int w, int h)
		{
			panel.Location=new Point(x,y);
			panel.Size=new Size(w,h);
			panel.BringToFront();
			ControlPanel.Controls.Add(panel);
			panel.BringToFront();
		}
		/// <summary>
		/// Lays out one 90×19 button per problem, 21 pixels apart starting at y 70. Indices 0–7
		/// fill the column at x 30 (y 70 to 217), and index 8 onward restarts at y 70 in the column
		/// at x 130, so 16 problems give 8 per column. Each button carries its index for OnProblem.
		/// </summary>
		private void InitProblemLabels()
		{
			int y=70;
			int x=30;

			for(int i=0;i<problems.Length;++i)
			{
				if(i==8)
				{
					y=70;
					x=130;
				}
				Control panel=new IndexCustomButton(problems[i].Name,i,CustomButton.bg90x19);
				AddResizePanel(panel,x,y,90,19);
				panel.Click+=new EventHandler(OnProblem);
				y+=21;
			}
		}

		/// <summary>
		/// The button's Index is its position in problems, so that ProblemDef is passed to its own
		/// form's SetFields before the form is shown. This window is only hidden, so it stays alive
		/// alongside the form.
		/// </summary>
		private void OnProblem(object sender, EventArgs args)
		{
			IndexCustomButton btn=(IndexCustomButton)sender;
			problems[btn.Index].Form.SetFields(problems[btn.Index]);
			problems[btn.Index].Form.Show();
			Hide();
		}

		/// <summary>
		/// ControlPanel starts at y 296, below the 240×295 pictureBox2, in a 250×607 client area;
		/// clicking pictureBox2 moves the panel up. The Load handler runs the support check.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AVCalculator));
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.pictureBox2 = new System.Windows.Forms.PictureBox();
			this.ControlPanel = new System.Windows.Forms.Panel();
			// 
			// pictureBox1
			// 
			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox1.Location = new System.Drawing.Point(-5, 0);
			this.pictureBox1.Size = new System.Drawing.Size(245, 290);
			// 
			// pictureBox2
			// 
			this.pictureBox2.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox2.Image")));
			this.pictureBox2.Size = new System.Drawing.Size(240, 295);
			this.pictureBox2.Click += new System.EventHandler(this.pictureBox2_Click);
			// 
			// ControlPanel
			// 
			this.ControlPanel.Controls.AddRange(new System.Windows.Forms.Control[] {
			this.pictureBox1});
			this.ControlPanel.Location = new System.Drawing.Point(0, 296);
			this.ControlPanel.Size = new System.Drawing.Size(245, 295);
			// 
			// AVCalculator
			// 
			this.ClientSize = new System.Drawing.Size(250, 607);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
			this.ControlPanel,
			this.pictureBox2});
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Text = "AVIA (E6-B)";
			this.Load += new System.EventHandler(this.AVCalculator_Load);

		}
		#region Quit on close
		/// <summary>
		/// Disposes the form as it closes; the Dispose override only forwards to the base class.
		/// </summary>
		private void AVCalculator_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			Dispose();
		}
		#endregion
		#region Main
		/// <summary>
		/// Exactly three arguments start the calculator in dependent mode, used as question, image
		/// path and pictures; any other count starts it with empty strings and dep 0.
		/// </summary>
		static void Main(string[] args)
		{
			if(args.Length!=3)
				System.Windows.Forms.Application.Run(new AVCalculator("","","",0));
			else
				System.Windows.Forms.Application.Run(new AVCalculator(args[0],args[1],args[2],1));
		}
		#endregion
		#region Support
		/// <summary>
		/// Support decides whether loading continues. If installed, state 0 runs Check(0) and any
		/// other state Check(1); if not installed, FirstRun comes first and then Check(0). A failed
		/// check asks to register: No exits, while Yes opens Registration, where Cancel exits and
		/// any other result disposes the dialog and lets loading finish. Each Exit is followed by
		/// return, so no more of the handler runs.
		/// </summary>
		private void AVCalculator_Load(object sender, System.EventArgs e)
		{
			Cursor.Current=Cursors.Default;
			Support sup=new Support();
			if(sup.Installed())
			{
				switch(sup.State())
				{
					case 0:
					{
						if(sup.Check(0))
							break;
						else
						{
							if(MessageBox.Show("Trial period expired. Register? ", "AviaE6B",MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation,MessageBoxDefaultButton.Button1)==DialogResult.Yes)
							{
								Registration reg=new Registration();
								if(reg.ShowDialog()==DialogResult.Cancel)
								{
									Application.Exit();
									return;
								}
								reg.Dispose();
							}
							else
							{
								Application.Exit();
								return;
							}						
						}
					}break;
					default:
					{
						if(sup.Check(1))
							break;
						else 
						{
							if(MessageBox.Show("Registration period expired. Register? ", "AviaE6B",MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation,MessageBoxDefaultButton.Button1)==DialogResult.Yes)
							{
								Registration reg=new Registration();
								if(reg.ShowDialog()==DialogResult.Cancel)
								{
									Application.Exit();
									return;
								}
								reg.Dispose();
							}
							else
							{
								Application.Exit();
								return;
							}						
						}
					}break;
				}
			}
			else
			{
				sup.FirstRun();
				if(!sup.Check(0))
					if(MessageBox.Show("Registration period expired. Register? ", "AviaE6B",MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation,MessageBoxDefaultButton.Button1)==DialogResult.Yes)
					{
						Registration reg=new Registration();
						if(reg.ShowDialog()==DialogResult.Cancel)
						{
							Application.Exit();
							return;
						}
						reg.Dispose();
					}
					else
					{
						Application.Exit();
						return;
					}
			}
		}
		#endregion

		/// <summary>
		/// Hides the cover image and moves ControlPanel from y 296 to the top, showing the problem
		/// buttons in its place.
		/// </summary>
		private void pictureBox2_Click(object sender, EventArgs e)
		{
			pictureBox2.Visible=false;
			ControlPanel.Top=0;
		}
		



	}
}
