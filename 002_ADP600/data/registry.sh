#!/bin/bash
# Seeds Mono's registry with the keys and values of the Windows CE device that 002 (ADP600) opens, listed in
# registry.txt beside this script, through Mono's own registry code (the csharp command of mono-complete).
# A value that is already there is left as it is, so running it again changes nothing.
# Mono keeps HKEY_LOCAL_MACHINE in /etc/mono/registry/LocalMachine and HKEY_CURRENT_USER in
# ~/.mono/registry/CurrentUser (one folder per key, in lower case: key names match without regard to case).
set -euo pipefail
export ADP600_REGISTRY_TXT="$(cd "$(dirname "$0")" && pwd)/registry.txt"
csharp -e "$(cat <<'CS'
try {
foreach (string line in System.IO.File.ReadAllLines(System.Environment.GetEnvironmentVariable("ADP600_REGISTRY_TXT"))) {
	var m = System.Text.RegularExpressions.Regex.Match(line, @"^(HKLM|HKCU)\s+(\S+)\s+(\S+)\s+(DWord|String|MultiString)\s*(.*)$");
	if (!m.Success) continue;
	var hive = m.Groups[1].Value == "HKLM" ? Microsoft.Win32.Registry.LocalMachine : Microsoft.Win32.Registry.CurrentUser;
	var key = hive.CreateSubKey(m.Groups[2].Value);
	string name = m.Groups[3].Value, kind = m.Groups[4].Value, data = m.Groups[5].Value.Trim();
	if (key.GetValue(name) == null) {
		if (kind == "DWord") key.SetValue(name, int.Parse(data), Microsoft.Win32.RegistryValueKind.DWord);
		else if (kind == "MultiString") key.SetValue(name, data.Split(','), Microsoft.Win32.RegistryValueKind.MultiString);
		else key.SetValue(name, data, Microsoft.Win32.RegistryValueKind.String);
		System.Console.WriteLine("seeded " + m.Groups[1].Value + "\\" + m.Groups[2].Value + " " + name);
	}
	key.Close();
}
} catch (System.Exception e) { System.Console.Error.WriteLine("registry.sh: " + e.Message); System.Environment.Exit(1); }
CS
)"
