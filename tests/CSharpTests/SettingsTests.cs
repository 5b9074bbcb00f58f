/*
 * Checks the Settings library against the emptied test registry. InterfaceR writes, reads, lists
 * and deletes a test entry. Support records a first run that Check counts as day 1 of a 30-day
 * trial. Registration refuses bad input and leaves the state and serial unchanged.
 */
using System;
using System.Windows.Forms;
using Settings;
using Xunit;

namespace CSharpTests
{
	[Collection("registry")]
	public class SettingsTests
	{
		/// <summary>
		/// Runs before each test and shares the "registry" collection with AviaE6BTests, so the two
		/// never clear the registry under each other.
		/// </summary>
		public SettingsTests()
		{
			TestDevice.ClearRegistry();
		}

		[Fact]
		public void InterfaceR_WritesReadsListsAndDeletesATestEntry()
		{
			var reg = new InterfaceR();
			Assert.True(reg.CreateSubKeyLM(@"SOFTWARE\ZALRARO CORP\PQ\Tests"));
			// The fourth argument comes back from GetCreationTime, and the version is read from
			// the entry's own subkey.
			Assert.True(reg.InsertTestReg("PQ_Trial", "1.0", 0, 1));

			Assert.Equal(1, reg.GetCreationTime("PQ_Trial"));
			Assert.Equal("1.0", reg.GetSKeyValueLM(@"SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial", "Version"));
			Assert.False(reg.vs("PQ_Trial"));
			Assert.True(reg.CheckTestEntry("PQ_Trial"));

			Assert.True(reg.DeleteTestReg("PQ_Trial"));
			Assert.False(reg.CheckTestEntry("PQ_Trial"));
			// After the delete, an integer read of the entry's Tr value gives -1.
			Assert.Equal(-1, reg.GetIKeyValueLM(@"SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial", "Tr"));
		}

		[Fact]
		public void Support_FirstRunRecordsTheTrialThatCheckCountsDaysOf()
		{
			// Only the product key exists beforehand, so Installed is false until FirstRun writes
			// its record.
			new InterfaceR().CreateSubKeyLM(@"SOFTWARE\ZALRARO CORP\PQ");
			var support = new Support();
			Assert.False(support.Installed());

			support.FirstRun();

			Assert.True(support.Installed());
			Assert.Equal((int)Support.InstalledMode.Demo, support.State());
			bool ok = false;
			// Answering No to the register prompt still lets Check return true inside the trial.
			var shown = TestDevice.Answering(DialogResult.No, () => ok = support.Check(support.State()));
			Assert.True(ok);
			Assert.Equal(new[] { "Day 1 from the 30 days trial period. Register now?" }, shown);
		}

		[Fact]
		public void Registration_RefusesMalformedSerialsMissingDataAndKeysThatFailTheCheck()
		{
			new InterfaceR().CreateSubKeyLM(@"SOFTWARE\ZALRARO CORP\PQ");
			var form = new Registration();
			TestDevice.Call(form, "Registration_Load", form, EventArgs.Empty);
			var cases = new[]
			{
				new[] { "Pilot", "12G4", "0000", "ABCD", "abcd", "Invalid activation key format!" },
				new[] { "Pilot", "123", "0000", "ABCD", "abcd", "Invalid activation key format!" },
				new[] { "", "1234", "0000", "ABCD", "abcd", "Please enter all the registration data!" },
				new[] { "Pilot", "1234", "0000", "ABCD", "abcd", "Invalid ActivationKey !" },
			};
			foreach (var c in cases)
			{
				string[] boxes = { "LicenseeBox", "p1box", "p2box", "p3box", "p4box" };
				for (int i = 0; i < boxes.Length; i++)
					TestDevice.Field<TextBox>(form, boxes[i]).Text = c[i];
				var shown = TestDevice.Answering(DialogResult.OK, () => TestDevice.Call(form, "btnRegister_Click", null, EventArgs.Empty));
				Assert.Equal(new[] { c[5] }, shown);
			}
			// No refusal closes the form, sets a registered state or writes a serial.
			Assert.Equal(DialogResult.None, form.DialogResult);
			Assert.Equal(0, new Support().State());
			Assert.Equal("", new InterfaceR().GetSKeyValueLM(@"SOFTWARE\ZALRARO CORP\PQ", "SN"));
		}
	}
}
