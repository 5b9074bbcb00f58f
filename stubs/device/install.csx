// Stand-in for the Pocket PC and the CAB installers of the two programs: records in the registry
// what they hold before the first start, and nothing more (no registration or licence value).
// Run from the repository's root after the build, with the programs' MONO_REGISTRY_PATH:
//     csharp stubs/device/install.csx
using System.IO;
using Microsoft.Win32;

// A device records its folders with "\" (PilotQuest's SetUpdates splits them there).
string pq = Path.GetFullPath("001_PilotQuest/src/bin/Debug/net48").Replace('/', '\\');
string e6b = Path.GetFullPath("002_aviaE6B/src/bin/Debug/net48");

// On a device this key is always there; both programs' first runs read it.
Registry.CurrentUser.CreateSubKey(@"Security\Software\Microsoft").Close();

// PilotQuest's installer: its own key and the shipped trial test, marked as the trial.
RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial");
key.SetValue("Tr", 1);
key.Close();
key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Apps\ZALRARO CORP PilotQuest");
key.SetValue("Instl", 1);
key.SetValue("InstlDir", pq);
key.Close();

// The E6-B's installer: its own key, its install entry and the folder PilotQuest starts it from.
Registry.LocalMachine.CreateSubKey(@"SOFTWARE\ZALRARO CORP\FC").Close();
key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Apps\ASITCON CORP AVIA (E6-B)");
key.SetValue("Instl", 1);
key.SetValue("InstlDir", e6b);
key.Close();
key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\ASITCON CORP\FC");
key.SetValue("InstallDirectory", e6b);
key.Close();
