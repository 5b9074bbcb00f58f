/*
 * A registration dialog collects a licensee name and a serial split over four boxes. It checks
 * that each part is four hexadecimal characters and passes the uppercased values to the Device
 * object's VS method. On success it writes registration values to the registry through InterfaceR
 * and closes with OK. Typing a full part moves focus to the next box, and focusing any input box
 * raises the soft input panel through Sip.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;


namespace Settings
{
	/// <summary>
	/// Form for entering the licensee and serial number.
	/// </summary>
	public class Registration : System.Windows.Forms.Form
	{
		/// <summary>
		/// Set only in Registration_Load. Both btnRegister_Click and WriteInfo read it.
		/// </summary>
		public Device mdev;
		private string AppHeaderName="Pilot Quest";

		internal System.Windows.Forms.TextBox LicenseeBox;
		internal System.Windows.Forms.TextBox p4box;
		internal System.Windows.Forms.Button btnRegister;
		internal System.Windows.Forms.TextBox p3box;
		internal System.Windows.Forms.TextBox p2box;
		internal System.Windows.Forms.TextBox p1box;
		internal System.Windows.Forms.PictureBox PictureBox1;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.ToolBar toolBar1;
		private Graphics g;

		public Registration()
		{
			InitializeComponent();
			// Runs after InitializeComponent, so these heights of 17 replace the designer's 21.
			this.p1box.Size=new System.Drawing.Size(32,17);
			this.p2box.Size=new System.Drawing.Size(32,17);
			this.p3box.Size=new System.Drawing.Size(32,17);
			this.p4box.Size=new System.Drawing.Size(32,17);
			this.LicenseeBox.Size=new System.Drawing.Size(149,17);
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Registration));
			this.LicenseeBox = new System.Windows.Forms.TextBox();
			this.p4box = new System.Windows.Forms.TextBox();
			this.btnRegister = new System.Windows.Forms.Button();
			this.p3box = new System.Windows.Forms.TextBox();
			this.p2box = new System.Windows.Forms.TextBox();
			this.p1box = new System.Windows.Forms.TextBox();
			this.PictureBox1 = new System.Windows.Forms.PictureBox();
			this.btnCancel = new System.Windows.Forms.Button();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.LicenseeBox.BackColor = System.Drawing.Color.AliceBlue;
			this.LicenseeBox.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.LicenseeBox.Location = new System.Drawing.Point(83, 128);
			this.LicenseeBox.Size = new System.Drawing.Size(149, 21);
			this.LicenseeBox.Text = "";
			this.LicenseeBox.GotFocus += new System.EventHandler(this.LicenseeBox_GotFocus);
			this.p4box.BackColor = System.Drawing.Color.AliceBlue;
			this.p4box.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.p4box.Location = new System.Drawing.Point(200, 168);
			this.p4box.MaxLength = 4;
			this.p4box.Size = new System.Drawing.Size(32, 21);
			this.p4box.Text = "";
			this.p4box.GotFocus += new System.EventHandler(this.p4box_GotFocus);
			this.p4box.TextChanged += new System.EventHandler(this.p4box_TextChanged);
			this.btnRegister.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.btnRegister.Location = new System.Drawing.Point(160, 208);
			this.btnRegister.Size = new System.Drawing.Size(64, 22);
			this.btnRegister.Text = "Register";
			this.btnRegister.Click += new System.EventHandler(this.btnRegister_Click);
			this.p3box.BackColor = System.Drawing.Color.AliceBlue;
			this.p3box.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.p3box.Location = new System.Drawing.Point(161, 168);
			this.p3box.MaxLength = 4;
			this.p3box.Size = new System.Drawing.Size(32, 21);
			this.p3box.Text = "";
			this.p3box.GotFocus += new System.EventHandler(this.p3box_GotFocus);
			this.p3box.TextChanged += new System.EventHandler(this.p3box_TextChanged);
			this.p2box.BackColor = System.Drawing.Color.AliceBlue;
			this.p2box.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.p2box.Location = new System.Drawing.Point(122, 168);
			this.p2box.MaxLength = 4;
			this.p2box.Size = new System.Drawing.Size(32, 21);
			this.p2box.Text = "";
			this.p2box.GotFocus += new System.EventHandler(this.p2box_GotFocus);
			this.p2box.TextChanged += new System.EventHandler(this.p2box_TextChanged);
			this.p1box.BackColor = System.Drawing.Color.AliceBlue;
			this.p1box.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.p1box.Location = new System.Drawing.Point(83, 168);
			this.p1box.MaxLength = 4;
			this.p1box.Size = new System.Drawing.Size(32, 21);
			this.p1box.Text = "";
			this.p1box.GotFocus += new System.EventHandler(this.p1box_GotFocus);
			this.p1box.TextChanged += new System.EventHandler(this.p1box_TextChanged);
			this.PictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("PictureBox1.Image")));
			this.PictureBox1.Size = new System.Drawing.Size(240, 328);
			this.btnCancel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.btnCancel.Location = new System.Drawing.Point(88, 208);
			this.btnCancel.Size = new System.Drawing.Size(64, 22);
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			this.ClientSize = new System.Drawing.Size(250, 303);
			this.ControlBox = false;
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.LicenseeBox);
			this.Controls.Add(this.p4box);
			this.Controls.Add(this.btnRegister);
			this.Controls.Add(this.p3box);
			this.Controls.Add(this.p2box);
			this.Controls.Add(this.p1box);
			this.Controls.Add(this.PictureBox1);
			this.Controls.Add(this.toolBar1);
			this.Text = "Pilot Quest";
			this.Load += new System.EventHandler(this.Registration_Load);
		}
		#endregion

		private void btnRegister_Click(object sender, System.EventArgs e)
		{
			// ValidateSerialFormat already demands four characters in every part, so the emptiness
			// test below can only fail on an empty LicenseeBox.
			if(ValidateSerialFormat())
			{
				if(LicenseeBox.Text!="" && p1box.Text!="" && p2box.Text!="" && p3box.Text!="" && p4box.Text!="")
				{
					// For the parts "1a2b", "3C4D", "5e6f" and "7A8B", this builds
					// "1a2b-3C4D-5e6f-7A8B", which is uppercased in the next call.
					string hash=p1box.Text+"-"+p2box.Text+"-"+p3box.Text +"-"+ p4box.Text ;

					// Every argument is uppercased, so the case the user typed does not change the
					// outcome.
					if (mdev.VS(hash.ToUpper(),"PilotQuest".ToUpper(),LicenseeBox.Text.ToUpper(),"1.0".ToUpper())==false)
					{

						MessageBox.Show("Invalid ActivationKey !",AppHeaderName);
						return;
					}
					// The registry is written before DialogResult is set, and setting DialogResult
					// closes the modal dialog.
					WriteInfo(hash);			

					this.DialogResult=DialogResult.OK;
				}
				else
				{
					MessageBox.Show("Please enter all the registration data!",AppHeaderName);
				}
			}
			else
			{
				MessageBox.Show("Invalid activation key format!",AppHeaderName);
			}
		}

		private void LicenseeBox_GotFocus(object sender, System.EventArgs e)
		{
			Sip.Show();
		}

		private void p1box_TextChanged(object sender, System.EventArgs e)
		{
			// On the fourth character, focus jumps ahead and the next box's text is selected, so
			// new typing replaces it; MaxLength stops a fifth character.
			if(p1box.Text.Length==4)
			{
				p2box.Focus();
				p2box.SelectionStart=0;
				p2box.SelectionLength=4;
			}
		}

		private void p1box_GotFocus(object sender, System.EventArgs e)
		{
			Sip.Show();
		}

		private void p2box_TextChanged(object sender, System.EventArgs e)
		{
			if(p2box.Text.Length==4)
			{
				p3box.Focus();
				p3box.SelectionStart=0;
				p3box.SelectionLength=4;
			}
		}

		private void p2box_GotFocus(object sender, System.EventArgs e)
		{
			Sip.Show();
		}

		private void p3box_TextChanged(object sender, System.EventArgs e)
		{
			if(p3box.Text.Length==4)
			{
				p4box.Focus();
				p4box.SelectionStart=0;
				p4box.SelectionLength=4;
			}
		}

		private void p3box_GotFocus(object sender, System.EventArgs e)
		{
			Sip.Show();
		}

		private void p4box_TextChanged(object sender, System.EventArgs e)
		{
			if(p4box.Text.Length==4)
			{
				// The last part has no further box, so focus goes to the Register button.
				btnRegister.Focus();				
			}
		}

		private void p4box_GotFocus(object sender, System.EventArgs e)
		{
			Sip.Show();
		}

		private bool ValidateSerialFormat()
		{
			if(p1box.Text.Length!=4 || p2box.Text.Length!=4 || p3box.Text.Length!=4 || p4box.Text.Length!=4)
				return false;

			// Hex digits are accepted in either case; for example, "12G4" fails at 'G'.
			char[] serialchars="0123456789ABCDEFabcdef".ToCharArray();
			string words=p1box.Text+p2box.Text+p3box.Text+p4box.Text;
			char[] chars= words.ToCharArray();
			foreach (char c in chars)
			{
				bool isfound=false;
				foreach (char a in serialchars)
				{
					if(c==a)
					{
						isfound=true;
						break;
					}
				}
				if(isfound==false)
					return false;
			}
			return true;
		}

		private void Registration_Load(object sender, System.EventArgs e)
		{
			mdev=new Device();
			// The Graphics over the background image is shared by every CustomLabel and disposed
			// right after they are constructed.
			g = System.Drawing.Graphics.FromImage(PictureBox1.Image);
			CustomLabel l1=new CustomLabel("Licensee:",new Font("Tahoma",8,FontStyle.Regular),Color.Black,new Point(188,112),g);
			CustomLabel l2=new CustomLabel("Serial number:",new Font("Tahoma",8,FontStyle.Regular),Color.Black,new Point(164,154),g);
			CustomLabel l3=new CustomLabel("-",new Font("Tahoma",9,FontStyle.Regular),Color.Black,new Point(117,172),g);
			CustomLabel l4=new CustomLabel("-",new Font("Tahoma",9,FontStyle.Regular),Color.Black,new Point(156,172),g);
			CustomLabel l5=new CustomLabel("-",new Font("Tahoma",9,FontStyle.Regular),Color.Black,new Point(195,172),g);
			g.Dispose();
		}

		private void WriteInfo(string sn)
		{
			InterfaceR reg=new InterfaceR();
			// The same expDate value from mdev is stored under both the current-user and
			// local-machine hives.
			reg.WriteValueCU("Security\\WCE5","Current3",Convert.ToInt32(mdev.expDate));
			reg.WriteValueLM("Security\\System\\Compatible","Current2",Convert.ToInt32(mdev.expDate));
			
			reg.WriteValueLM("SOFTWARE\\ZALRARO CORP\\PQ","SN",sn);
			reg.WriteValueLM("SOFTWARE\\ZALRARO CORP\\PQ","Registred",1);
			// Stores the whole number of days from the fixed start date to today, as computed by
			// DateDiff.
			reg.WriteValueLM("Security\\System\\Compatible","LAT",DateDiff(new DateTime(1970,1,1),DateTime.Today));
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Closes the dialog without writing anything to the registry.
			this.DialogResult=DialogResult.Cancel;
		}


		public static int DateDiff(DateTime startDate, DateTime endDate)
		{
			int i=0;
			try
			{
				// If endDate is earlier than startDate, the span is negative and so is the result.
				TimeSpan ts = new TimeSpan(endDate.Ticks - startDate.Ticks); 
				// Convert.ToInt32 rounds TotalDays to the nearest integer, with halves going to
				// even, so 1.5 days gives 2 and 2.5 gives 2.
				i= Convert.ToInt32(ts.TotalDays);
			}
			catch(Exception err)
			{
				// A day count beyond int range throws. The result then becomes -1 and the error is
				// shown.
				i=-1;
				MessageBox.Show(err.ToString()+". Diff " + i.ToString());
			}
			return i;
		}


	}


	/// <summary>
	/// The static constructor builds each root key once, from a RootKeys value cast to uint and a
	/// root path.
	/// </summary>
	public sealed class CERegistry
	{
		// Methods
		public CERegistry()	{}

		// Fields
		public static readonly CERegistryKey LocalMachine;
		public static readonly CERegistryKey CurrentUser;
		public static readonly CERegistryKey ClassesRoot;
		public static readonly CERegistryKey Users;

		// Static Constructor
		static CERegistry()
		{
			CERegistry.LocalMachine = new CERegistryKey((uint) RootKeys.LocalMachine, @"\HKEY_LOCAL_MACHINE", true, true);
			CERegistry.CurrentUser = new CERegistryKey((uint) RootKeys.CurrentUser, @"\HKEY_CURRENT_USER", true, true);
			CERegistry.ClassesRoot = new CERegistryKey((uint) RootKeys.ClassesRoot, @"\HKEY_CLASSES_ROOT", true, true);
			CERegistry.Users = new CERegistryKey((uint) RootKeys.Users, @"\HKEY_USERS", true, true);
		}
	}

#region SIP
	public class Sip
	{
		private enum SIPStatus
		{ 
			SIPF_OFF =  0x00000000,
			SIPF_ON = 0x00000001
		}

		/// <summary>
		/// SipShowIM comes from coredll.dll and receives the on or off flag; Show and Hide ignore
		/// its return value.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("coredll.dll")]
		private static extern int SipShowIM(SIPStatus i);

		public static void Show()
		{
			Sip.SipShowIM(SIPStatus.SIPF_ON);
		}


		public static void Hide()
		{
			Sip.SipShowIM(SIPStatus.SIPF_OFF);
		}
	}
#endregion
}
