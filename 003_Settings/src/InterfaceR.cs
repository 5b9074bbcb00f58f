/*
 * Wraps CERegistry for reading, writing and creating values under LocalMachine and CurrentUser,
 * plus per-application install entries and per-test registration records. Most methods open a key,
 * act on it, close it and report failure through a return value such as -1, null, "", 0 or false
 * rather than an exception. Test records sit under a fixed LocalMachine path, one subkey per test
 * ID, holding Version, Registred and Tr.
 */
using System;

namespace Settings
{
	public class InterfaceR
	{
		
		public InterfaceR()
		{
		}

		public Int32 GetIKeyValueLM(string keyName,string ValueName)
		{
			CERegistryKey rkey = CERegistry.LocalMachine.OpenSubKey(keyName);
			if(rkey == null) return -1;
			// A missing key gives -1; a null from GetValue converts to 0, so 0 also stands for an
			// empty value.
			Int32 val = Convert.ToInt32(rkey.GetValue(ValueName));
		    rkey.Close();
            return val;
		}

		public string GetSKeyValueLM(string keyName,string ValueName)
		{
			CERegistryKey rkey = CERegistry.LocalMachine.OpenSubKey(keyName);
			if(rkey == null) return null;
			// A missing key gives null, while a null from GetValue becomes an empty string.
			string val = Convert.ToString(rkey.GetValue(ValueName));
			rkey.Close();
			return val;
		}

		public bool WriteValueLM(string keyName,string ValueName,Object Val)
		{
			// Writes only into an existing key; it never creates one.
			CERegistryKey rkey = CERegistry.LocalMachine.OpenSubKey(keyName);
			if(rkey == null) return false;
			rkey.SetValue(ValueName,Val);
			rkey.Close();
			return true;
		}

		public bool CreateSubKeyLM(string keyName)
		{
			// Creation errors are swallowed; success is judged by reopening the key, so a key that
			// already existed also gives true.
			try
			{
				CERegistry.LocalMachine.CreateSubKey(keyName);
			}

			catch(Exception e)
			{}
			
			CERegistryKey rkey1 = CERegistry.LocalMachine.OpenSubKey(keyName);
			if(rkey1 == null)
			{
				return false;
			}
			else 
			{
				rkey1.Close();
				return true;
			}

		}

		/// <summary>
		/// The CurrentUser methods below mirror the LocalMachine ones above.
		/// </summary>
		public Int32 GetIKeyValueCU(string keyName,string ValueName)
		{
			CERegistryKey rkey = CERegistry.CurrentUser.OpenSubKey(keyName);
			if(rkey == null) return -1;
			Int32 val = Convert.ToInt32(rkey.GetValue(ValueName));
			rkey.Close();
			return val;
		}

		public string GetSKeyValueCU(string keyName,string ValueName)
		{
			CERegistryKey rkey = CERegistry.CurrentUser.OpenSubKey(keyName);
			if(rkey == null) return null;
			string val = Convert.ToString(rkey.GetValue(ValueName));
			rkey.Close();
			return val;
		}

		public bool WriteValueCU(string keyName,string ValueName,Object Val)
		{
			CERegistryKey rkey = CERegistry.CurrentUser.OpenSubKey(keyName);
			if(rkey == null) return false;
			rkey.SetValue(ValueName,Val);
			rkey.Close();
			return true;
		}

		public bool CreateSubKeyCU(string keyName)
		{
			try
			{
				CERegistry.CurrentUser.CreateSubKey(keyName);
			}

			catch(Exception e)
			{}
			
			CERegistryKey rkey1 = CERegistry.CurrentUser.OpenSubKey(keyName);
			if(rkey1 == null)
			{
				return false;
			}
			else 
			{
				rkey1.Close();
				return true;
			}

		}
		#region New Stuff....
		public bool ExistsCU(string keyName)
		{
			CERegistryKey rkey = CERegistry.CurrentUser.OpenSubKey(keyName);
			if(rkey == null)
			{
				return false;
			}
			rkey.Close();
			return true;
		}

		#endregion
		public string GetInstallDir(string ApplicationName)
		{
			// Reads InstlDir, the name SetAppInstallDir also writes; a missing key or a read error
			// gives an empty string.
			string RegKey = @"SOFTWARE\Apps\" + ApplicationName;
			CERegistryKey key = CERegistry.LocalMachine.OpenSubKey(RegKey); 
			
			if(key == null)
			{
				return "";
			}
			try
			{
				string sInstallDir = Convert.ToString(key.GetValue("InstlDir"));
				key.Close();
				return sInstallDir;
			}
			catch(Exception e) {return "";}
		}

		public bool UninstallApp(string ApplicationName)
		{
			string RegKey = @"SOFTWARE\Apps\" + ApplicationName;
			CERegistryKey key = CERegistry.LocalMachine.OpenSubKey(RegKey); 
			
			if(key == null)
			{
				return false;
			}
			// Instl is set to 0 before the install entry is deleted and stays changed if the
			// deletion step fails; true needs both steps to succeed.
			try
			{
				key.SetValue("Instl",0);
				key.Close();
			}
			catch(Exception e){key.Close();return false;}
			CERegistryKey key2;
			try
			{
				key2 = CERegistry.LocalMachine.OpenSubKey(@"Security\AppInstall");
				if(key2 == null)
				{
					return false;
				}
				key2.DeleteSubKeyTree(ApplicationName);
				key2.Close();
				return true;
			}
			catch(Exception e1)
			{return false;}
			
		}

		public bool SetAppInstallDir(string ApplicationName,string path)
		{
			string RegKey = @"SOFTWARE\Apps\" + ApplicationName;
			CERegistryKey key = CERegistry.LocalMachine.OpenSubKey(RegKey); 
			
			if(key == null)
			{
				return false;
			}
			try
			{
				// Both value names get the path; GetInstallDir reads InstlDir.
				key.SetValue("InstallDir",path);
				key.SetValue("InstlDir",path);
				key.Close();
				return true;
			}
			catch(Exception e){key.Close();return false;}
		}

		public bool vs(string TestID)
		{
			string RegKey = @"SOFTWARE\ZALRARO CORP\PQ\Tests\" + TestID;
			CERegistryKey key = CERegistry.LocalMachine.OpenSubKey(RegKey);
			if(key == null)
			{
				return false;
			}

			// Only a stored value of exactly 1 counts as registered; a missing key gives false.
			int registered = Convert.ToInt32(key.GetValue("Registred"));
			key.Close();
			if(registered == 1)
			{
				return true;
			}
			return false;
		}

		public int GetCreationTime(string TestID)
		{
			string RegKey = @"SOFTWARE\ZALRARO CORP\PQ\Tests\" + TestID;
			CERegistryKey key = CERegistry.LocalMachine.OpenSubKey(RegKey);
			if(key == null)
			{
				return 0;
			}

			// A missing key gives 0, the same as a stored creation time of 0.
			int tr = Convert.ToInt32(key.GetValue("Tr"));
			key.Close();
			return tr;
		}

		public bool InsertTestReg(string TestID,string TestVersion,int Registred,int creationtime)
		{
			string RegKey = @"SOFTWARE\ZALRARO CORP\PQ\Tests\" + TestID;
			// Creates the test's subkey or keeps an existing one, then reopens it and overwrites
			// all three values.
			CERegistryKey key = CERegistry.LocalMachine.CreateSubKey(RegKey);
			
			CERegistryKey key1 = CERegistry.LocalMachine.OpenSubKey(RegKey);
			if(key1 == null)
			{
				return false;
			}

			key1.SetValue("Version",TestVersion);
			key1.SetValue("Registred",Registred);
			key1.SetValue("Tr",creationtime);
			key1.Close();
			return true;
		}

		public bool DeleteTestReg(string TestID)
		{
			// Any failure, including a missing Tests key, returns false.
			try
			{
				string RegKey = @"SOFTWARE\ZALRARO CORP\PQ\Tests";
				CERegistryKey rkey = CERegistry.LocalMachine.OpenSubKey(RegKey);
				rkey.DeleteSubKeyTree(TestID);
				rkey.Close();
				return true;
			}
			catch(Exception e) {return false;}
		}

		public bool CheckTestEntry(string TestID)
		{
			string RegKey = @"SOFTWARE\ZALRARO CORP\PQ\Tests";
			CERegistryKey key = CERegistry.LocalMachine.OpenSubKey(RegKey);
			if(key == null)
			{
				return false;
			}
			// Names are copied before the key closes; the match below ignores case.
			string[] strk = key.GetSubKeyNames();
			key.Close();
			for(int i = 0; i< strk.Length;i++)
			{
				// check for the test id.
				if(string.Compare(strk[i], TestID, true) == 0)
				{
					return true;
				}
			}
			return false;
		}
	}
}
