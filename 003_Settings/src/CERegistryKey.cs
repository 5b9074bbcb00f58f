/*
 * Wraps a Microsoft.Win32.RegistryKey. The public constructor picks a root key, and OpenSubKey and
 * CreateSubKey return new wrappers around child keys. Reads, writes, deletes, listing and Close
 * all pass straight to the wrapped key.
 */
using System;
using Microsoft.Win32;

namespace Settings
{
	/// <summary>
	/// A key of the device registry, handing the work on to Microsoft.Win32.RegistryKey.
	/// </summary>
	public class CERegistryKey
	{
		private RegistryKey key;

		private CERegistryKey(RegistryKey key)
		{
			this.key = key;
		}

		public CERegistryKey(uint hKey, string name, bool writable, bool isRoot)
		{
			// Maps the numeric root handle to a standard root. Any value other than ClassesRoot,
			// CurrentUser or LocalMachine falls to Users.
			switch((RootKeys)hKey)
			{
				case RootKeys.ClassesRoot: key = Registry.ClassesRoot; break;
				case RootKeys.CurrentUser: key = Registry.CurrentUser; break;
				case RootKeys.LocalMachine: key = Registry.LocalMachine; break;
				default: key = Registry.Users; break;
			}
		}

		public CERegistryKey OpenSubKey(string name)
		{
			// Opens the child for writing. A missing child gives null, not a wrapper around null.
			RegistryKey sub = key.OpenSubKey(name, true);
			return sub == null ? null : new CERegistryKey(sub);
		}

		public CERegistryKey CreateSubKey(string name)
		{
			return new CERegistryKey(key.CreateSubKey(name));
		}

		public object GetValue(string name)
		{
			return key.GetValue(name);
		}

		public void SetValue(string name, object value)
		{
			key.SetValue(name, value);
		}

		public void DeleteSubKeyTree(string name)
		{
			key.DeleteSubKeyTree(name);
		}

		public string[] GetSubKeyNames()
		{
			return key.GetSubKeyNames();
		}

		public void Close()
		{
			key.Close();
		}
	}
}
