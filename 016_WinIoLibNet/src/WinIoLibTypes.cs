using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace WinIoLibNet
{
	public interface IPjlComm : IDisposable
	{
		void Connect(string address, int tcpPort, int iMaxWaitSec, bool bReadResponse, WinIoLibNetPortType portType);

		void Write(byte[] bytes);

		int Read(byte[] bytes, int offset, int len);

		int Read(byte[] bytes, int offset, int len, int iMaxWaitMiliSec);

		/// <summary>
		/// Callers can size read buffers from this value.
		/// </summary>
		int ReceiveBufferSize { get; }

		/// <summary>
		/// BeginWriteParts, WritePart and EndWriteParts bracket one logical write made of several
		/// pieces.
		/// </summary>
		void BeginWriteParts();

		void WritePart(byte[] bytes);

		void EndWriteParts();

		bool ReadyForPJL();
	}

	// DO NOT CHANGE THE ORDER OF THE FIELDS! THEY MUST BE THE SAME VALUE AND ORDER AS IN THE ENUM DEFINED FOR C/C++.
	public enum WinIoLibNetFxStatus
	{
		Fail,			// Function was not successfull
		Success,		// Function was successful
		BufferTooSmall,		// Function was not successful because buffer passed in was too small.
		InvalidParameter,	// Function was not successful because a required parameter is missing in a file passed in.
		DeviceIsBusy,		// A function cannot complete now because there was a conflict. For example, if IOLib sends multiple requests to pause or resume a printer.
		CouldNotPauseDevice, 	// Windows claimed it could not pause this printer.
		Timeout			// A function timed out waiting for a response.
	}

	// This enum defines the MASTER value used to describe port types that are returned by the
	// different 'functions' that are designed to pull out the type of port.  
	// DO NOT CHANGE THE ORDER OF THE FIELDS! THEY MUST BE THE SAME VALUE AND ORDER AS IN THE ENUM DEFINED FOR C/C++.
	public enum WinIoLibNetPortType
	{
		Unknown,	// Cannot determine port type		
		COM,		// Serial port
		LPT,		// Parallel port
		USB,		// USB port
		TCP,		// Network port using mostly raw ports (9100 or LPR), but also supports IPP.
		SNMP,		// Network port not supported by this library
		RAW = USB, Usb = USB, Console = USB, Network = TCP, UsbNetPrint = TCP
	}	

	public partial class LocalPorts
	{
		///<summary>
		///Returns PJL devices found by discovery
		///</summary>
		public static IEnumerable<DeviceID> GetPjlDevices(int flags)
		{
			// Enumeration is lazy, so Discover runs only when the caller starts iterating.
			foreach (string port in Discover(flags))
			{
				DeviceID d = new DeviceID(port);

				// Only devices whose ID reports both flags are yielded; any other discovered port
				// is skipped silently.
				if (d.IsVELROTRO && d.HasPJL)
					yield return d;
			}
		}

		///<summary>
		///Returns PJL devices found on the ports
		///</summary>
		public static IEnumerable<DeviceID> GetPjlDevicesFromPorts(int flags)
		{
			foreach (string port in GetPorts(flags))
			{
				DeviceID d = new DeviceID(port);

				if (d.IsVELROTRO && d.HasPJL)
					yield return d;
			}
		}
	}

	public partial class PJLcomm : WBase, IDisposable
	{
		///<summary>
		///Takes the queued parts one by one
		///</summary>
		IEnumerable<string> QueuedParts()
		{
			// Dequeuing drains the queue as parts are consumed; a second enumeration yields only
			// what was enqueued since.
			while(0<queuedParts.Count)
				yield return queuedParts.Dequeue();
		}
	}

	public partial class PjlJobLogs
	{
		///<summary>
		/// Return job logs by job/offset/stamp
		///</summary>
		public static IEnumerable<Dictionary<string, string>> JobLogs(string job)
		{
			// Records are separated by the literal marker <nl>; empty pieces between consecutive
			// markers are skipped.
			foreach (string line in Regex.Split(job, "<nl>"))
			{
				if (string.IsNullOrEmpty(line))
					continue;

				Dictionary<string, string> ht = PjlUtil.Parse2Dict(line);

				string _jo = ValN(ht, "JOB REPORT");

				// Lines with no JOB REPORT entry produce no records.
				if (_jo == null)
					continue;

				string[]jo = _jo.Split('|');

				// Index 0 of the pipe-split report is skipped; each later field is a job ID, and
				// JobNum is its 1-based position.
				for (int ii = 1; ii < jo.Length; ii++)
				{
					string jn = jo[ii];
					string st = ValN(ht, "Stamp " + jn + " START");
					// BEGIN is the fallback key when no START stamp exists; Stamp stays null if
					// neither is present.
					if (st == null)
						st = ValN(ht, "Stamp " + jn + " BEGIN");

					Dictionary<string, string> result = new Dictionary<string, string>()
					{
						{"RawJob", ValN(ht,"JOB REPORT")},
						{"JobNum", ii.ToString()},
						{"Printer", ValN(ht,"PRINTER NAME") },
						{"Timestamp", ValN(ht,"TIME")},
						{"JobID", jn},
						{"Stamp", st},
						{"NowPage", ValN(ht, "Stamp "+jn+" NOW PAGE")},
						{"TotalPage", ValN(ht, "Stamp "+jn+" TOTAL PAGE")},
						{"PageDate", DtNs(ValN(ht, "PRINT DATE")) },
						{"Memory",ValN(ht,"MEMORY")}
					};

					yield return result;
				}
			}
		}
	}

	public partial class PjlUtil
	{
		///<summary>
		///Extracts PJL responses into a collection
		///</summary>
		public static IEnumerable<PjlResponse> GetPjlResponses(string s)
		{
			// A null or empty reply yields an empty sequence rather than throwing.
			if (!string.IsNullOrEmpty(s))
			{
				foreach (string line in SplitPjlResponses(s))
				{
					PjlResponse r = new PjlResponse(line);

					// Lines that do not parse to a command are dropped.
					if (null == r.Command)
						continue;

					yield return r;
				}
			}
		}
	}
}
