/*
 * Tracks a trial period and registration state by spreading day counts across several registry
 * keys, reached through the CU and LM methods of an InterfaceR instance. FirstRun seeds a start
 * day, splits that day into two parts stored in different keys, and records a last-access day.
 * LoadParameters reads these values back into fields. Check and CheckU then test that the parts
 * still add up, that the clock has not moved back, and how many days have passed. SameDay limits
 * how many checks may pass on one day, and every day value is a whole-day count from DateDiff.
 */
using System;
using System.Windows.Forms;

namespace Settings
{
    public class Support
    {
        public enum InstalledMode { Demo = 0, Registered = 1 }
        /// <summary>
        /// Registry accessor shared by every method; all reads and writes go through it.
        /// </summary>
        private InterfaceR Book;
        /// <summary>
        /// WKeyPath and S1KeyPath are used only with the CU methods, UKeyPath and S2KeyPath only
        /// with the LM methods.
        /// </summary>
        private string WKeyPath = "Security\\Software\\Microsoft\\Compatible";
        private string UKeyPath = "SOFTWARE\\ZALRARO CORP\\PQ";
        private string S1KeyPath = "Security\\WCE5";
        private string S2KeyPath = "Security\\System\\Compatible";
        /// <summary>
        /// Start day as a DateDiff day count; the two split parts k2Current2 and k3Current2 must
        /// add back to it.
        /// </summary>
        private int k1Date;
        /// <summary>
        /// Last day on which a check passed its clock tests; a value later than today means the
        /// clock was set back.
        /// </summary>
        private int LAT;
        private int k2Current1;
        private int k2Current2;
        private int k2Current3;
        private int k3Current2;
        private int k3Current3;

        public Support()
        {
            Book = new InterfaceR();
        }
        /// <summary>
        /// A zero read of the Run value counts as not installed; FirstRun sets Run to 1.
        /// </summary>
        public bool Installed()
        {
            int i = 0;
            i = Book.GetIKeyValueLM(UKeyPath, "Run");
            if (i == 0)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Any nonzero Registred value maps to 1, so the result always matches an InstalledMode
        /// value.
        /// </summary>
        public int State()
        {
            int i = 0;
            i = Book.GetIKeyValueLM(UKeyPath, "Registred");
            if (i == 0)
            {
                return 0;
            }
            return 1;
        }
        public void FirstRun()
        {
            if (!Book.ExistsCU(WKeyPath))
            {
                Book.CreateSubKeyCU(WKeyPath);
            }
            // An existing SystemDate is kept, so a repeat call does not restart the trial; only a
            // zero read takes today's day count.
            int i = Book.GetIKeyValueCU(WKeyPath, "SystemDate");
            if (i != 0)
            {
                k1Date = i;
            }
            else
            {
                k1Date = DateDiff(new DateTime(1970, 1, 1), DateTime.Today);
                Book.WriteValueCU(WKeyPath, "SystemDate", k1Date);
            }
            Book.CreateSubKeyLM(S2KeyPath);
            Book.CreateSubKeyCU(S1KeyPath);
            Book.WriteValueCU(S1KeyPath, "Current1", 30);
            // Splits the start day with a divisor of 1 to 6 taken from the day itself. For
            // example, 19000 % 6 = 4 and 19000 / 5 = 3800, which leaves 15200 for the other part.
            // The parts go to different keys so the checks can test that they still sum to k1Date.
            k2Current2 = Convert.ToInt32(k1Date / (k1Date % 6 + 1));
            k3Current2 = k1Date - k2Current2;
            Book.WriteValueCU(S1KeyPath, "Current2", k2Current2);
            Book.WriteValueLM(S2KeyPath, "Current1", k3Current2);
            Book.WriteValueLM(S2KeyPath, "LAT", k1Date);
            Book.WriteValueLM(UKeyPath, "Date", k1Date);
            // Run is written last, so Installed reports true only after the other values have been
            // written.
            Book.WriteValueLM(UKeyPath, "Run", 1);
        }
        public bool Check(int state)
        {
            // Fields must be loaded before SameDay runs, because SameDay compares against LAT.
            LoadParameters(state);
            if (state == 0)
            {
                if (!SameDay())
                {
                    return true;
                }
                // 30 is the value FirstRun writes to Current1; any other value fails this test.
                if (k2Current1 != 30)
                {
                    return true;
                }
                if (k1Date != k2Current2 + k3Current2)
                {
                    return true;
                }
                if (k2Current2 != Convert.ToInt32(k1Date / (k1Date % 6 + 1)))
                {
                    return true;
                }
                // d is the number of days since the start day; a negative value means today is
                // before the stored start.
                int d = DateDiff(new DateTime(1970, 1, 1), DateTime.Today) - k1Date;
                if (d < 0)
                {
                    return true;
                }
                if (LAT > DateDiff(new DateTime(1970, 1, 1), DateTime.Today))
                {
                    return true;
                }
                // LAT moves to today only after the clock tests pass, so the next run compares
                // against today.
                Book.WriteValueLM(S2KeyPath, "LAT", DateDiff(new DateTime(1970, 1, 1), DateTime.Today));
                if (d >= 30)
                {
                    return true;
                }
                // d counts from zero, so the first day shows as Day 1; for example, start 19000
                // and today 19010 give Day 11.
                if (MessageBox.Show("Day " + Convert.ToString(d + 1) + " from the 30 days trial period. Register now?", "Pilot Quest", MessageBoxButtons.YesNo, MessageBoxIcon.None) == DialogResult.Yes)
                {
                    Registration reg = new Registration();
                    reg.ShowDialog();
                }
                return true;
            }
            else
            {
                // The registered branch runs the same sum and split tests, skips the Current1
                // test, and moves SameDay after the date test.
                if (k1Date != k2Current2 + k3Current2)
                {
                    return true;
                }
                if (k2Current2 != Convert.ToInt32(k1Date / (k1Date % 6 + 1)))
                {
                    return true;
                }
                int d = DateDiff(new DateTime(1970, 1, 1), DateTime.Today) - k1Date;
                if (d < 0)
                {
                    return true;
                }

                if (!SameDay())
                {
                    return true;
                }

                if (LAT > DateDiff(new DateTime(1970, 1, 1), DateTime.Today))
                {
                    return true;
                }
                Book.WriteValueLM(S2KeyPath, "LAT", DateDiff(new DateTime(1970, 1, 1), DateTime.Today));
                // Current3 in the CU key and Current2 in the LM key must hold the same value
                // before the day test is reached.
                if (k3Current3 == k2Current3)
                {
                    int n = k3Current3 - DateDiff(new DateTime(1970, 1, 1), DateTime.Today);
                    if (d >= n)
                    {
                        return true;
                    }
                    return true;
                }
                return true;
            }
        }
        /// <summary>
        /// Runs the same tests as Check, but the registered branch returns false when a test fails,
        /// and returns true only when the two stored values match and d is below n.
        /// </summary>
        public bool CheckU(int state)
        {
            LoadParameters(state);
            if (state == 0)
            {
                if (!SameDay())
                {
                    return true;
                }
                if (k2Current1 != 30)
                {
                    return true;
                }
                if (k1Date != k2Current2 + k3Current2)
                {
                    return true;
                }
                if (k2Current2 != Convert.ToInt32(k1Date / (k1Date % 6 + 1)))
                {
                    return true;
                }
                int d = DateDiff(new DateTime(1970, 1, 1), DateTime.Today) - k1Date;
                if (d < 0)
                {
                    return true;
                }
                if (LAT > DateDiff(new DateTime(1970, 1, 1), DateTime.Today))
                {
                    return true;
                }
                Book.WriteValueLM(S2KeyPath, "LAT", DateDiff(new DateTime(1970, 1, 1), DateTime.Today));
                if (d >= 30)
                {
                    return true;
                }
                // The answer to this prompt is not acted on here.
                MessageBox.Show("Day " + Convert.ToString(d + 1) + " from the 15 days trial period. Register now?", "Pilot Quest", MessageBoxButtons.YesNo, MessageBoxIcon.None);
                return true;
            }
            else
            {
                if (k1Date != k2Current2 + k3Current2)
                {
                    return false;
                }
                if (k2Current2 != Convert.ToInt32(k1Date / (k1Date % 6 + 1)))
                {
                    return false;
                }
                int d = DateDiff(new DateTime(1970, 1, 1), DateTime.Today) - k1Date;
                if (d < 0)
                {
                    return false;
                }

                if (!SameDay())
                {
                    return false;
                }

                if (LAT > DateDiff(new DateTime(1970, 1, 1), DateTime.Today))
                {
                    return false;
                }
                Book.WriteValueLM(S2KeyPath, "LAT", DateDiff(new DateTime(1970, 1, 1), DateTime.Today));
                if (k3Current3 == k2Current3)
                {
                    int n = k3Current3 - DateDiff(new DateTime(1970, 1, 1), DateTime.Today);
                    if (d >= n)
                    {
                        return false;
                    }
                    return true;
                }
                return false;
            }
        }
        /// <summary>
        /// The demo state reads five values; any other state also reads the Current3 and Current2
        /// pair that the registered day test uses.
        /// </summary>
        internal void LoadParameters(int state)
        {
            if (state == 0)
            {
                k1Date = Book.GetIKeyValueLM(UKeyPath, "Date");
                k2Current1 = Book.GetIKeyValueCU(S1KeyPath, "Current1");
                k2Current2 = Book.GetIKeyValueCU(S1KeyPath, "Current2");
                k3Current2 = Book.GetIKeyValueLM(S2KeyPath, "Current1");
                LAT = Book.GetIKeyValueLM(S2KeyPath, "LAT");
            }
            else
            {
                k1Date = Book.GetIKeyValueLM(UKeyPath, "Date");
                k2Current1 = Book.GetIKeyValueCU(S1KeyPath, "Current1");
                k2Current2 = Book.GetIKeyValueCU(S1KeyPath, "Current2");
                k2Current3 = Book.GetIKeyValueCU(S1KeyPath, "Current3");
                k3Current2 = Book.GetIKeyValueLM(S2KeyPath, "Current1");
                k3Current3 = Book.GetIKeyValueLM(S2KeyPath, "Current2");
                LAT = Book.GetIKeyValueLM(S2KeyPath, "LAT");
            }
        }
        /// <summary>
        /// Counts calls made on the current LAT day in the Counter value. Once the stored count
        /// reaches 70, the next call computes 71 and returns false without writing, so every later
        /// call that day also fails. A call on a different day resets the counter to 1.
        /// </summary>
        internal bool SameDay()
        {
            int n = Book.GetIKeyValueCU(WKeyPath, "Counter"); ;
            if (LAT == DateDiff(new DateTime(1970, 1, 1), DateTime.Today))
            {
                n++;
                if (n > 70)
                {
                    return false;
                }
                Book.WriteValueCU(WKeyPath, "Counter", n);
                return true;
            }
            else
            {
                Book.WriteValueCU(WKeyPath, "Counter", 1);
                return true;
            }
        }

        /// <summary>
        /// Whole days between two dates, with TotalDays rounded to the nearest int; with
        /// DateTime.Today at midnight this gives exact day counts. Any failure shows the exception
        /// and returns -1.
        /// </summary>
        public static int DateDiff(DateTime startDate, DateTime endDate)
        {
            int result = 0;
            try
            {
                TimeSpan tsDifference = new TimeSpan(endDate.Ticks - startDate.Ticks);
                result = Convert.ToInt32(tsDifference.TotalDays);
            }
            catch (Exception e)
            {
                result = -1;
                MessageBox.Show(e.ToString() + ". Diff " + result.ToString());
            }

            return result;

        }
    }
}
