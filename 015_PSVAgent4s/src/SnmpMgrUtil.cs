/*
 * Wraps an IPWorks SNMP manager for SNMPv1 queries to network devices, used in either a
 * synchronous or an asynchronous mode. In synchronous mode (Timeout 5 seconds) GetSync and
 * WalkSync read the result straight from the manager's object list. In asynchronous mode (Timeout
 * 0) GetAsync fires one GET request per address and OID, and the OnResponse handler puts each
 * returned object into qResponses under a lock. GetAsync then polls that queue once a second until
 * every address has answered, its time runs out or StopAsyncWait is called. PollPrintDevices uses
 * the asynchronous path to collect model names and MAC addresses.
 */
using nsoftware.IPWorksSSNMP;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;

using PSVCore;
using static PSVCore.Printing.SpConfigXml;

namespace PSVAgent4s
{
	class SnmpMgrUtil : PsvCoreBase, IDisposable
	{
		int syncWaitSeconds = 5;
		Snmpmgr snmpmgr1;

		// async rspns qu & event
		public int delayMsec; // between iterations of sends
		internal int broadcastId;
		/// <summary>
		/// Filled only while non-null; the event handler and GetAsync both lock it.
		/// </summary>
		public Queue<Response> qResponses;		// used internally for multi-threaded access
		/// <summary>
		/// Exists only while GetAsync is waiting, so StopAsyncWait has no effect at other times.
		/// </summary>
		AutoResetEvent stopWaiting;				//    "         "               "                "

		public SnmpMgrUtil()
		{
			snmpmgr1 = new Snmpmgr();
			snmpmgr1.OnResponse += snmpmgr1_OnResponse;
			snmpmgr1.Timeout = 0; // disable sync
		}
		public SnmpMgrUtil(int timeoutSeconds)
		{
			snmpmgr1 = new Snmpmgr();
			// The response handler is attached only when timeoutSeconds is 0, the asynchronous
			// case.
			if (timeoutSeconds == 0)
				snmpmgr1.OnResponse += snmpmgr1_OnResponse;
			snmpmgr1.Timeout = timeoutSeconds;
			snmpmgr1.SNMPVersion = SnmpmgrSNMPVersions.snverV1;
		}

		public void Dispose()
		{
			snmpmgr1.Dispose();
		}

		public void ConfigV1(bool syncrhonous)
		{
			snmpmgr1.SNMPVersion = SnmpmgrSNMPVersions.snverV1;
			snmpmgr1.Timeout = syncrhonous ? syncWaitSeconds : 0;
			snmpmgr1.Config("ForceLocalPort=False");
		}

		public void ConfigV3(SnmpmgrSNMPVersions version, String contextName, string snmpV3User,
			SnmpmgrEncryptionAlgorithms encrType, string encrPassword, SnmpmgrAuthenticationProtocols authType, string authPassword)
		{
			snmpmgr1.SNMPVersion = version;
			// V3 setup always uses the synchronous timeout.
			snmpmgr1.Timeout = syncWaitSeconds;
			snmpmgr1.Config("ForceLocalPort=False");
			// Discover and the credentials apply only to V3.
			if (snmpmgr1.SNMPVersion == SnmpmgrSNMPVersions.snverV3)
			{
				if (!string.IsNullOrEmpty(contextName))
					snmpmgr1.Config("ContextName=" + contextName);

				snmpmgr1.User = snmpV3User;
				snmpmgr1.EncryptionAlgorithm = encrType;
				snmpmgr1.EncryptionPassword = encrPassword;
				snmpmgr1.AuthenticationProtocol = authType;
				snmpmgr1.AuthenticationPassword = authPassword;

				// Issue the Discover method to identify the agents nonEngineID.
				// Also, the discover method identifies when the agent's time ticks are set.
				snmpmgr1.Discover();
			}
		}

		void snmpmgr1_OnResponse(object sender, SnmpmgrResponseEventArgs e)
		{
			string addr = e.SourceAddress; int stat = snmpmgr1.ErrorStatus;
			w("snmp response: " + addr + " status: " + stat);

			for (int i = 0; i < snmpmgr1.Objects.Count; i++)
			{
				SNMPObjectTypes t = snmpmgr1.Objects[i].ObjectType;
				string oid = snmpmgr1.Objects[i].Oid;

				// The value is null when the reply has an error status or the object is null or
				// no-such-object. The MAC OID is formatted from its raw bytes.
				Response r = new Response()
				{
					status = stat,
					address = addr,
					oid = oid,
					value = stat != 0 
						  || t == SNMPObjectTypes.otNull
						  || t == SNMPObjectTypes.otNoSuchObject
						  ? null 
						  : oid == "1.3.6.1.2.1.2.2.1.6.1" ? FormatMacAddressB(snmpmgr1.Objects[i].ValueB) : snmpmgr1.Objects[i].Value
				};

				w(" oid: " + r.oid + " value: " + r.value);

				if (qResponses != null)
					lock (qResponses) qResponses.Enqueue(r);
			}
		}

static public string GetVal(Dictionary<string, string> d, string name)
{
	// A missing name gives null rather than an exception.
	if (!d.ContainsKey(name)) return null;
	return d[name];
}

		public class Response
		{
			public int status;
			public string address;
			public string error;
			public string oid;
			public string value;
		}

		public void StopAsyncWait()
		{
			if (stopWaiting != null)
				stopWaiting.Set();
		}
		public Dictionary<string, Dictionary<string, string>> GetAsync(IEnumerable<string> addresses, IEnumerable<string> oids, int maxWaitSeconds)
		{
			ConfigV1(false);

			qResponses = new Queue<Response>();
			Dictionary<string, Dictionary<string, string>> qRet = new Dictionary<string, Dictionary<string, string>>();
			int iAddressCount = 0;

w("Async SNMP timeout: " + snmpmgr1.Timeout);
			foreach (string address in addresses)
			{
				iAddressCount++;
				snmpmgr1.RemoteHost = address;
				foreach (string oid in oids)
				{
					snmpmgr1.Objects.Clear();
					snmpmgr1.Objects.Add(new SNMPObject(oid, (byte[])null, SNMPObjectTypes.otOctetString));
					// With Timeout 0 the call does not wait for a reply. DoEvents lets the handler
					// run, and for 4 addresses and 3 OIDs, 12 requests are sent.
					snmpmgr1.SendGetRequest();
					snmpmgr1.DoEvents();
					if (delayMsec > 0) Thread.Sleep(delayMsec);
				}
			}

			// Created only after all sends, so an earlier StopAsyncWait call is lost.
			stopWaiting = new AutoResetEvent(false);
			for (int sec = 0; sec < maxWaitSeconds; sec++)
			{
w("SNMP wait... " + sec);
				// A stop signal breaks out before the queue is copied, so replies from that last
				// second are not returned.
				if (stopWaiting.WaitOne(1000, false))
					break;

				// The queue is never emptied. Each pass copies every reply again, and later values
				// for the same OID overwrite earlier ones.
				lock (qResponses)
				foreach (Response r in qResponses)
				{
					if (!qRet.ContainsKey(r.address))
						qRet[r.address] = new Dictionary<string, string>();

					qRet[r.address][r.oid] = r.value;
				}

				// An address counts once it has any reply, even if only some of its OIDs answered.
				// Duplicate addresses raise iAddressCount above the number of distinct keys, so
				// then the wait runs to maxWaitSeconds.
				if (qRet.Count >= iAddressCount)
					break;
			}
			stopWaiting = null;
			return qRet;
		}

		public Response GetSync(string address, IEnumerable<string> oids)
		{
			ConfigV1(true);
			snmpmgr1.RemoteHost = address;
			snmpmgr1.Objects.Clear();
			foreach (string oid in oids)
			{
				// All OIDs go in one request, but only the first object's OID and value are
				// returned.
				snmpmgr1.Objects.Add(new SNMPObject(oid, (byte[])null, SNMPObjectTypes.otNull));
			}
			snmpmgr1.SendGetRequest();

			Response r = new Response();
			r.status = snmpmgr1.ErrorStatus;
			r.oid = snmpmgr1.Objects[0].Oid;
			if (r.status == 0)
				r.value = snmpmgr1.Objects[0].Value;
			else
				r.error = snmpmgr1.ErrorDescription;
			return r;
		}

		public int? GetIntN(string address, string oid)
		{
			Response r = GetSync(address, new string[] { oid });

			int i;
			// Null on an error status, an empty value or text that is not an integer. Exceptions
			// from GetSync are not caught here.
			return r != null && r.status == 0 
				&& !string.IsNullOrEmpty(r.value)
				&& Int32.TryParse(r.value, out i)
					? i : (int?)null;
		}

		public string GetStrN(string address, string oid)
		{
			try
			{
				Response r = GetSync(address, new string[] { oid });

				// Any exception from the query also yields null.
				return r != null && r.status == 0
					? r.value : null;
			} catch { return null; }
		}


		public IEnumerable<Response> WalkSync(string address, string oidStart, int count)
		{
			// As an iterator, nothing here runs until the caller starts enumerating.
			ConfigV1(true);
			snmpmgr1.RemoteHost = address;
			snmpmgr1.Objects.Clear();
			snmpmgr1.Objects.Add(new SNMPObject(oidStart, (byte[])null, SNMPObjectTypes.otOctetString));

			// Yields count - 1 responses: count 5 sends 4 GET-NEXT requests. An error does not end
			// the loop.
			for (int i = 1; i < count; i++)
			{
				// The object list is not cleared between requests, so each GET-NEXT is sent with
				// whatever list the previous one left.
				snmpmgr1.SendGetNextRequest();

				Response resp = new Response();
				resp.status = snmpmgr1.ErrorStatus;
				resp.oid = snmpmgr1.Objects[0].Oid;
				if (resp.status == 0)
					resp.value = snmpmgr1.Objects[0].Value;
				else
					resp.error = snmpmgr1.ErrorDescription;
				yield return resp;
			}
		}

		public static string FormatMacAddressB(byte[] macaddress)
		{
			try
			{
				if (macaddress == null || macaddress.Length != 6)
					return null;

				int intValue;
				StringBuilder tmpStr = new StringBuilder();
				for (int j = 0; j <= 5; j++)
				{
					intValue = macaddress[j];
					if (intValue < 16)
						tmpStr.Append("0");
					// Each byte becomes two uppercase hex digits: 10 gives "0" then "A", so "0A",
					// and 6 bytes give six pairs joined by dashes.
					tmpStr.Append(String.Format("{0:X}", intValue));
					if (j < 5)
						tmpStr.Append("-");
				}
				string ret = tmpStr.ToString();
				// An all-zero address is returned as null.
				return ret != "00-00-00-00-00-00" ? ret : null; // filter bad
			}
			catch { return null; }
		}

		public static Dictionary<string, PrintDevice> PollPrintDevices(List<string> listAddresses, int delayMsec)
		{
			Dictionary<string, PrintDevice> ret = new Dictionary<string, PrintDevice>();

			using (var smu = new SnmpMgrUtil())
			{
				smu.delayMsec = delayMsec;
				// Waits up to 3 seconds for replies.
				var snmpRet = smu.GetAsync(listAddresses, new string[]
				{
					"1.3.6.1.4.1.2001.1.1.1.1.1.3530.0",	// VELROTRO MODEL_NAME
					"1.3.6.1.2.1.2.2.1.6.1",			    // MAC address
					"1.3.6.1.4.1.641.2.1.2.1.2.1",		    // Lexmark model
				}, 3);

				foreach (var snmpLn in snmpRet)
				{
					Dictionary<string, string> d = snmpLn.Value;
					if (d == null) continue;
					string model = GetVal(d, "1.3.6.1.4.1.2001.1.1.1.1.1.3530.0");
					// Falls back to the second model OID when the first gives no value.
					if (string.IsNullOrEmpty(model))
						model = GetVal(d, "1.3.6.1.4.1.641.2.1.2.1.2.1");

					PrintDevice pd = new PrintDevice()
					{
						address = snmpLn.Key,
						model = model,
						macAddress = GetVal(d, "1.3.6.1.2.1.2.2.1.6.1"),
					};

					// Only devices with both a model and a MAC address are kept, keyed by address.
					if (!string.IsNullOrEmpty(pd.model) && !string.IsNullOrEmpty(pd.macAddress))
						ret[pd.address] = pd;
				}
			}

			return ret;
		}

	}
}
