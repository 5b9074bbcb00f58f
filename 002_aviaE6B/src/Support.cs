/*
 * Keeps trial and registration state in registry values under current-user and local-machine keys
 * and checks them against today's day number from DateDiff. FirstRun records the first-run day and
 * splits it into two values that must add back to it. State reads the registered flag, and Check
 * loads values for that state through LoadParameters, verifies them, updates LAT and, when
 * unregistered, shows the trial day and may open Registration.
 */
using System;
using System.Windows.Forms;
using Settings;

namespace aviaE6B
{
public class Support
	{
		/// <summary>
		/// One InterfaceR serves every read and write.
		/// </summary>
		private InterfaceR Book;
		
		/// <summary>
		/// Day number of the first run.
		/// </summary>
		private int k1Date;
		/// <summary>
		/// Last day number recorded by Check; SameDay compares against it, so it must be loaded
		/// before SameDay runs.
		/// </summary>
		private int LAT;
		private int k2Current1;
		private int k2Current2;
		private int k2Current3;
		private int k3Current2;		
		private int k3Current3;


		/// <summary>
		/// Current-user key holding SystemDate and the SameDay Counter.
		/// </summary>
		private string WKeyPath="Security\\Software\\Microsoft";
		private string UKeyPath="SOFTWARE\\ZALRARO CORP\\FC";
		private string S1KeyPath="Security\\WCE4";
		private string S2KeyPath="Security\\System\\Check";


public Support()
		{
			Book=new InterfaceR();
		}

		/// <summary>
		/// Only a nonzero Run value counts as installed; FirstRun sets it to 1.
		/// </summary>
		internal bool Installed()
		{
			int value=0;
			value=Book.GetIKeyValueLM(UKeyPath,"Run");
			if(value==0)
				return false;
			return true;

		}

		/// <summary>
		/// Any nonzero Registred value maps to 1.
		/// </summary>
		internal int State()
		{
			int value=0;
 			value=Book.GetIKeyValueLM(UKeyPath,"Registred");
			if(value==0)
				return 0;
			else
				return 1;
			
		}

		/// <summary>
		/// An existing nonzero SystemDate is reused, so a repeated first run keeps the original
		/// start day.
		/// </summary>
		internal void FirstRun()
		{
			int val=Book.GetIKeyValueCU(WKeyPath,"SystemDate");
			if(val!=0)
			{
				k1Date=val;
			}
			else
			{
				k1Date=DateDiff(new DateTime(1970, 1, 1), DateTime.Today);
				Book.WriteValueCU(WKeyPath,"SystemDate",k1Date);
			}
		
			Book.CreateSubKeyLM(S2KeyPath);
			Book.CreateSubKeyCU(S1KeyPath);
			Book.WriteValueCU(S1KeyPath,"Current1",15);
			// Splits the day into two parts that sum back to it. For example, with k1Date=19000:
			// 19000%6=4, so 19000/5=3800 and 15200 go to the two keys.
			k2Current2=Convert.ToInt32(k1Date/((k1Date % 6)+1));
			k3Current2=k1Date- k2Current2;
			Book.WriteValueCU(S1KeyPath,"Current2",k2Current2);

			Book.WriteValueLM(S2KeyPath,"Current1",k3Current2);
			Book.WriteValueLM(S2KeyPath,"LAT",k1Date);

			Book.WriteValueLM(UKeyPath,"Date",k1Date);
			Book.WriteValueLM(UKeyPath,"Run",1);
			
		}

		/// <summary>
		/// Each failed consistency test returns at once, so LAT is updated and the trial prompt
		/// shown only after every test passes.
		/// </summary>
		internal bool Check(int state)
		{
			LoadParameters(state);
			if(state==0)
			{
				if(SameDay()==false)
				{
					return true;
				}
				if(k2Current1!=15 )
				{
					return true;
				}
				if(k1Date != k2Current2+k3Current2)
				{
					return true;
				}

				if(k2Current2!=Convert.ToInt32(k1Date/((k1Date % 6)+1)))
				{
					return true;
				}
				// Days since the first run; the prompt shows diff+1, so the first day reads "Day
				// 1".
				int diff=DateDiff(new DateTime(1970, 1, 1), DateTime.Today)-k1Date;
				if(diff<0)
				{
					return true;
				}
				if(LAT>DateDiff(new DateTime(1970, 1, 1), DateTime.Today))
				{
					return true;
				}
				Book.WriteValueLM(S2KeyPath,"LAT",DateDiff(new DateTime(1970, 1, 1), DateTime.Today));
				// At 15 or more days, no prompt appears.
				if(diff>=15)
				{
					return true;
				}
				else
				{
					if(MessageBox.Show("Day " +(diff+1) + " from the 15 days trial period. Register now?","AVIA",MessageBoxButtons.YesNo,MessageBoxIcon.None,MessageBoxDefaultButton.Button1)==DialogResult.Yes)
					{
						Registration f=new Registration();
						f.ShowDialog();
						// Disposed at once: under Mono a message box it showed would otherwise lay
						// out its controls again from the finalizer, after their fonts are gone.
						f.Dispose();
					}
				}
				return true;
			}

			// A registered state repeats the sum and quotient tests but skips the Current1 value
			// test.
			if(k1Date != k2Current2+k3Current2)
			{
				return true;
			}

			if(k2Current2!=Convert.ToInt32(k1Date/((k1Date % 6)+1)))
			{
				return true;
			}
			int diff2=DateDiff(new DateTime(1970, 1, 1), DateTime.Today)-k1Date;
			if(diff2<0)
			{
				return true;
			}
			if(SameDay()==false)
			{
				return true;
			}
			if(LAT>DateDiff(new DateTime(1970, 1, 1), DateTime.Today))
			{
				return true;
			}
			Book.WriteValueLM(S2KeyPath,"LAT",DateDiff(new DateTime(1970, 1, 1), DateTime.Today));
			if(k3Current3==k2Current3)
			{
				
				int diff3=k3Current3-DateDiff(new DateTime(1970, 1, 1), DateTime.Today);
				return ((diff2<diff3) ||true);
			}
			
			return true;
		}	

		/// <summary>
		/// Both branches read the same five values; a registered state also reads the two expiry
		/// copies written by Registration.WriteInfo.
		/// </summary>
		internal void LoadParameters(int state)
		{
			if(state==0)
			{
				k1Date=Book.GetIKeyValueLM(UKeyPath,"Date");
				k2Current1=Book.GetIKeyValueCU(S1KeyPath,"Current1");
				k2Current2=Book.GetIKeyValueCU(S1KeyPath,"Current2");
				k3Current2=Book.GetIKeyValueLM(S2KeyPath,"Current1");
				LAT=Book.GetIKeyValueLM(S2KeyPath,"LAT");
			}
			else
			{
				k1Date=Book.GetIKeyValueLM(UKeyPath,"Date");
				k2Current1=Book.GetIKeyValueCU(S1KeyPath,"Current1");
				k2Current2=Book.GetIKeyValueCU(S1KeyPath,"Current2");
				k2Current3=Book.GetIKeyValueCU(S1KeyPath,"Current3");
				k3Current2=Book.GetIKeyValueLM(S2KeyPath,"Current1");
				k3Current3=Book.GetIKeyValueLM(S2KeyPath,"Current2");
				LAT=Book.GetIKeyValueLM(S2KeyPath,"LAT");
			}
		}

		/// <summary>
		/// On the same day as LAT, Counter is incremented and saved; past 70, false is returned and
		/// the counter is left unsaved. On any other day, Counter resets to 1.
		/// </summary>
		internal bool SameDay()
		{
			int x=Book.GetIKeyValueCU(WKeyPath,"Counter");
			if(LAT==DateDiff(new DateTime(1970, 1, 1), DateTime.Today))
			{
				x=x+1;
				if(x>70)
				{
					return false;
				}
				Book.WriteValueCU(WKeyPath,"Counter",x);
				return true;
			}
			Book.WriteValueCU(WKeyPath,"Counter",1);
			return true;
		
		}
		/// <summary>
		/// Same day count as Registration.DateDiff, with -1 and a message box on error.
		/// </summary>
		public static int DateDiff(DateTime startDate, DateTime endDate)
		{

			int diffDate = 0;

			try
			{


				TimeSpan TS = new TimeSpan(endDate.Ticks - startDate.Ticks);


				diffDate = Convert.ToInt32(TS.TotalDays);


			}


			catch (Exception ex)
			{
				diffDate = -1; // indicates error
				MessageBox.Show(ex.ToString() + ". Diff " + diffDate);
				


			}

			return diffDate;

		}


	}
}
