// Stand-in for the device's other installed programs that the settings program starts or moves:
// the weather program (TitaniumWeather.exe), the refresh tool (CHomeRefresh.exe) and the icon set
// installer (ATPluginInstaller.exe). Laid out under each of those names, it only records a run: a
// line with its process id, its own file name and its arguments, appended to the file named by
// DEVICE_LOG (device.log in the working folder when that is unset). Process ids rise in the order
// the programs were started.
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;

class DeviceProgram {
	static void Main(string[] args) {
		string log=Environment.GetEnvironmentVariable("DEVICE_LOG");
		string line=Process.GetCurrentProcess().Id+" "+Path.GetFileName(Assembly.GetEntryAssembly().Location);
		if (args.Length>0) line+=" "+string.Join(" ",args);
		File.AppendAllText(string.IsNullOrEmpty(log)?"device.log":log,line+"\n");
	}
}
