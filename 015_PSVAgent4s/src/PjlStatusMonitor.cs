/*
 * Groups the Windows print queues by port and turns PJL status replies from those ports into
 * Windows printer status and status-log lines. The port map is static and is built on first access
 * to sdPorts, which also reads the debug flag. ProcessPjlStatus acts only when a port's filtered
 * code set differs from the last one stored for that port. It then pushes one mapped status to
 * every queue on the port and/or appends a log line, depending on the local config.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;

using System.ServiceProcess;

using PSVCore;
using PSVCore.PSVAgent;
using PSVCore.Windows;
using WinIoLibNet;
using static WinIoLibNet.PjlUtil;

namespace PSVAgent4s
{
	class PjlStatusMonitor
	{
		static SortedDictionary<string, PrintPort> _sdPorts;
		static public SortedDictionary<string, PrintPort> sdPorts { 
			get { 
				if (_sdPorts == null) GetPrintQueues(); 
				return _sdPorts; 
			} 
		}

		private PjlStatusMonitor () { }

		public class PrintPort
		{
			public string port;
			public string deviceModel;
			public List<string> filteredPjlCodes;
			public List<PQDPSetup.PrintQueue> queues = new List<PQDPSetup.PrintQueue>();
		}

		static bool debug;
		static void GetPrintQueues()
		{
			debug = PSVAgentConfig.Local.DEBUG;
			// The field is assigned before the loop, so reading sdPorts inside it does not rebuild
			// the map again.
			_sdPorts = new SortedDictionary<string, PrintPort>();
			PQDPSetup.PrintQueue[] listQueues = PQDPSetup.EnumPrintQueues(null);

			foreach (var pq in listQueues)
			{
				// Several queues can share one port; they are collected under a single PrintPort.
				if (!sdPorts.ContainsKey(pq.port))
					sdPorts[pq.port] = new PrintPort() { port = pq.port, };
				sdPorts[pq.port].queues.Add(pq);
			}
		}

		public static void FindUsbPorts()
		{
			foreach (DeviceID did in JobLogsManager.FindUsbOkiPjlDevices()) // no change if list empty...
				SetDeviceModel(did.port, did.Model);
		}

		//  device model - for the status log file
		public static void SetDeviceModel(string portName, string deviceModel)
		{ if (sdPorts.ContainsKey(portName)) sdPorts[portName].deviceModel = deviceModel; }

		public static void ProcessPjlStatus(string port, PjlResponse pjlResponse)
		{
			// A quoted "?" value or a reply without status information changes nothing.
			if (pjlResponse.Value == "\"?\"" || pjlResponse.Status == null)
				return;

			if (!sdPorts.ContainsKey(port))
				return;

			PrintPort pp = sdPorts[port];
			List<string> lstFilteredPjlCodes = StatusCodes.FilterPjlCodes(pjlResponse.Status.Codes);

			if (debug) TraceUtil.LogMessage("Status Port: " + pp.port + " Model: " + pp.deviceModel 
				+ " PJL codes: " + pjlResponse.Status.Codes.Join(", ")
				+ " filtered: " + lstFilteredPjlCodes.Join(", "));

			// no change case
			if (pp.filteredPjlCodes != null && lstFilteredPjlCodes.Join(",") == pp.filteredPjlCodes.Join(","))
			{
				if (debug) TraceUtil.LogMessage(" = same as before...");
				return;	// same as previous
			}

			// The new codes are stored before either action runs, so the same codes arriving again
			// are skipped even if an action failed.
			pp.filteredPjlCodes = lstFilteredPjlCodes;

			// SetPrintQueuesStatus
			if (PSVAgentConfig.Local.StatusWin32 && sdPorts.ContainsKey(port)) 
				TraceUtil.TryLog(() => SetPrintQueuesStatus(pp, pjlResponse.Status)); // sets win32 printer status

			// AppendToLogFile
			if (!string.IsNullOrEmpty(PSVAgentConfig.Local.StatusLogFile))
				TraceUtil.TryLog(() => AppendToLogFile(pp, pjlResponse.Status)); // appends to status log file
		}

		private static void SetPrintQueuesStatus(PrintPort pp, PjlResponse.StatusInfo pjlSts)
		{
			List<string> lstStatusWin32 = new List<string>();
			// The raw codes, not the filtered ones, are mapped; the list is filled with names only
			// for the debug trace.
			uint statusWin32 = StatusCodes.MapPjl2WinCodes(pjlSts.Codes, lstStatusWin32);
			if (debug) 
				TraceUtil.LogMessage("  Win32 Status: " + lstStatusWin32.Join(", ") + " =" + statusWin32);

			foreach (var pq in pp.queues)
			{
				if (debug) TraceUtil.LogMessage("  Print Queue: " + pq.name);
				WinSpoolUtil.SetPrinterStatus(pq.name, statusWin32);
			}
		}

		public static void AppendToLogFile(PrintPort pp, PjlResponse.StatusInfo pjlSts)
		{
			// Writes one CRLF-ended line: time|port|model|codes|displays. A model never set by
			// SetDeviceModel appears empty.
			File.AppendAllText(PSVAgentConfig.Local.StatusLogFile, 
				DateTimeUtil.NowDateTime() + "|" + pp.port + "|" + pp.deviceModel
				+ "|" + pjlSts.Codes.Join(",")
				+ "|" + pjlSts.Displays.Join(",")
				+ "\r\n"
			);
		}
	}
}
