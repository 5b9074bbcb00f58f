using System.Runtime.InteropServices;

namespace aviaE6B
{
	/// <summary>
	/// Implements the user interface for showing SIP
	/// </summary>
	public class Sip
	{
		#region SIP Functions

		// Invokes the input panel IME window.
		[DllImport("coredll.dll")]
		private static extern int SipShowIM(SIPStatus i);

		private enum SIPStatus : int
		{
			SIPF_OFF     = 0x00,
			SIPF_ON      = 0x01,
		}

		#endregion		

		public static void Show()
		{
			SipShowIM(SIPStatus.SIPF_ON);
	
		}

		public static void Hide()
		{
			SipShowIM(SIPStatus.SIPF_OFF);
			
		}

	}
}
