using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;

namespace CSharpTests
{
	/// <summary>
	/// The tests' device: an empty registry (kept by test.runsettings in a folder of the tests' own)
	/// and an answer to each message box that the code under test shows.
	/// </summary>
	static class TestDevice
	{
		public static void ClearRegistry()
		{
			foreach (RegistryKey root in new[] { Registry.LocalMachine, Registry.CurrentUser })
				foreach (string name in root.GetSubKeyNames())
					root.DeleteSubKeyTree(name, false);
		}

		/// <summary>Runs action, answering each message box with answer; returns their texts.</summary>
		public static List<string> Answering(DialogResult answer, Action action)
		{
			var texts = new List<string>();
			var answered = new HashSet<Form>();
			var timer = new Timer { Interval = 50 };
			timer.Tick += (s, e) =>
			{
				foreach (Form f in new List<Form>(Application.OpenForms.Cast()))
				{
					FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
					if (text == null || !answered.Add(f)) continue;
					texts.Add((string)text.GetValue(f));
					f.DialogResult = answer;
				}
			};
			timer.Start();
			try { action(); } finally { timer.Dispose(); }
			return texts;
		}

		static IEnumerable<Form> Cast(this FormCollection forms)
		{
			foreach (Form f in forms) yield return f;
		}

		public static object Call(object target, string method, params object[] args)
		{
			return target.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).Invoke(target, args);
		}

		public static T Field<T>(object target, string name)
		{
			return (T)target.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(target);
		}
	}
}
