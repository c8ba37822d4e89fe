// Stand-in for the commercial SNMP component nsoftware.IPWorksSSNMP, written from 015's calls only: a manager
// (GET / GETNEXT, synchronous or, with Timeout 0, answered through OnResponse from a receive thread), a trap
// sender and a trap receiver. It speaks SNMP v1 and v2c over UDP (BER), community "public"; v3 is not supported.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace nsoftware.IPWorksSSNMP
{
	public enum SNMPObjectTypes { otInteger, otOctetString, otNull, otObjectId, otIPAddress, otCounter32, otGauge32, otTimeTicks, otOpaque, otCounter64, otNoSuchObject }
	public enum SnmpmgrSNMPVersions { snverV1, snverV2c, snverV3 }
	public enum SnmpagentSNMPVersions { snmpverV1, snmpverV2c, snmpverV3 }
	public enum SnmpmgrEncryptionAlgorithms { encraDES, encraAES }
	public enum SnmpmgrAuthenticationProtocols { authpHMACMD5, authpHMACSHA }

	public class IPWorksSSNMPException : Exception
	{
		public int Code { get; private set; }
		public IPWorksSSNMPException(int code, string message) : base(message) { Code = code; }
	}

	public class SNMPObject
	{
		public string Oid { get; set; }
		public byte[] ValueB { get; set; }
		public SNMPObjectTypes ObjectType { get; set; }

		public SNMPObject(string oid, byte[] value, SNMPObjectTypes type)
		{
			Oid = oid;
			ValueB = value;
			ObjectType = type;
		}

		/// <summary>The value as text: strings as they are, numbers in decimal, OIDs and addresses dotted.</summary>
		public string Value
		{
			get
			{
				if (ValueB == null) return null;
				switch (ObjectType)
				{
					case SNMPObjectTypes.otInteger: return Ber.Int(ValueB).ToString();
					case SNMPObjectTypes.otCounter32: case SNMPObjectTypes.otGauge32: case SNMPObjectTypes.otTimeTicks: case SNMPObjectTypes.otCounter64:
						return Ber.UInt(ValueB).ToString();
					case SNMPObjectTypes.otObjectId: return Ber.OidText(ValueB);
					case SNMPObjectTypes.otIPAddress: return string.Join(".", ValueB);
					case SNMPObjectTypes.otNull: case SNMPObjectTypes.otNoSuchObject: return null;
					default: return Encoding.GetEncoding(28591).GetString(ValueB);
				}
			}
		}
	}

	public class SNMPObjectList : List<SNMPObject> { }

	/// <summary>BER encoding of the SNMP messages.</summary>
	static class Ber
	{
		static readonly byte[] tags = { 0x02, 0x04, 0x05, 0x06, 0x40, 0x41, 0x42, 0x43, 0x44, 0x46, 0x80 };

		public static byte Tag(SNMPObjectTypes t) { return tags[(int)t]; }

		public static SNMPObjectTypes Type(byte tag)
		{
			int i = Array.IndexOf(tags, tag);
			return tag == 0x81 || tag == 0x82 ? SNMPObjectTypes.otNoSuchObject : i < 0 ? SNMPObjectTypes.otOctetString : (SNMPObjectTypes)i;
		}

		public static byte[] TLV(byte tag, byte[] v)
		{
			var ms = new MemoryStream();
			ms.WriteByte(tag);
			if (v.Length < 128) ms.WriteByte((byte)v.Length);
			else
			{
				byte[] l = BitConverter.GetBytes(v.Length).Reverse().SkipWhile(b => b == 0).ToArray();
				ms.WriteByte((byte)(0x80 | l.Length));
				ms.Write(l, 0, l.Length);
			}
			ms.Write(v, 0, v.Length);
			return ms.ToArray();
		}

		public static byte[] Seq(byte tag, params byte[][] parts) { return TLV(tag, parts.SelectMany(p => p).ToArray()); }

		public static byte[] IntBytes(long i)
		{
			var b = new List<byte>(BitConverter.GetBytes(i).Reverse());
			while (b.Count > 1 && ((b[0] == 0 && (b[1] & 0x80) == 0) || (b[0] == 0xFF && (b[1] & 0x80) != 0))) b.RemoveAt(0);
			return b.ToArray();
		}

		public static byte[] Integer(long i) { return TLV(0x02, IntBytes(i)); }

		public static byte[] OidBytes(string oid)
		{
			uint[] n = oid.Trim('.').Split('.').Select(uint.Parse).ToArray();
			var b = new List<byte> { (byte)(n[0] * 40 + (n.Length > 1 ? n[1] : 0)) };
			foreach (uint x in n.Skip(2))
			{
				var sub = new List<byte> { (byte)(x & 0x7F) };
				for (uint v = x >> 7; v > 0; v >>= 7) sub.Insert(0, (byte)(0x80 | (v & 0x7F)));
				b.AddRange(sub);
			}
			return b.ToArray();
		}

		public static string OidText(byte[] b)
		{
			if (b.Length == 0) return "";
			var parts = new List<string> { (b[0] / 40).ToString(), (b[0] % 40).ToString() };
			ulong v = 0;
			foreach (byte x in b.Skip(1))
			{
				v = (v << 7) | (uint)(x & 0x7F);
				if ((x & 0x80) == 0) { parts.Add(v.ToString()); v = 0; }
			}
			return string.Join(".", parts);
		}

		public static long Int(byte[] b)
		{
			long v = b.Length > 0 && (b[0] & 0x80) != 0 ? -1 : 0;
			foreach (byte x in b) v = (v << 8) | x;
			return v;
		}

		public static ulong UInt(byte[] b)
		{
			ulong v = 0;
			foreach (byte x in b) v = (v << 8) | x;
			return v;
		}

		/// <summary>Reads one TLV at pos.</summary>
		public static byte[] Read(byte[] data, ref int pos, out byte tag)
		{
			tag = data[pos++];
			int len = data[pos++];
			if ((len & 0x80) != 0)
			{
				int n = len & 0x7F;
				len = 0;
				for (int i = 0; i < n; i++) len = (len << 8) | data[pos++];
			}
			byte[] v = new byte[len];
			Array.Copy(data, pos, v, 0, len);
			pos += len;
			return v;
		}

		public static List<KeyValuePair<byte, byte[]>> Items(byte[] seq)
		{
			var list = new List<KeyValuePair<byte, byte[]>>();
			for (int pos = 0; pos < seq.Length;)
			{
				byte tag;
				byte[] v = Read(seq, ref pos, out tag);
				list.Add(new KeyValuePair<byte, byte[]>(tag, v));
			}
			return list;
		}

		public static byte[] VarBinds(IEnumerable<SNMPObject> objects, bool valuesToo)
		{
			return Seq(0x30, objects.Select(o => Seq(0x30, TLV(0x06, OidBytes(o.Oid)),
				valuesToo && o.ValueB != null ? TLV(Tag(o.ObjectType), o.ValueB) : new byte[] { 0x05, 0 })).ToArray());
		}

		public static SNMPObjectList ParseVarBinds(byte[] seq)
		{
			var list = new SNMPObjectList();
			foreach (var vb in Items(seq))
			{
				var p = Items(vb.Value);
				list.Add(new SNMPObject(OidText(p[0].Value), p[1].Value, Type(p[1].Key)));
			}
			return list;
		}

		public static byte[] Message(int version, byte[] pdu)
		{
			return Seq(0x30, Integer(version), TLV(0x04, Encoding.ASCII.GetBytes("public")), pdu);
		}
	}

	public class SnmpmgrResponseEventArgs : EventArgs
	{
		public string SourceAddress { get; set; }
		public int RequestId { get; set; }
	}

	/// <summary>SNMP manager: requests to RemoteHost:161 from one UDP socket.</summary>
	public class Snmpmgr : IDisposable
	{
		public delegate void OnResponseHandler(object sender, SnmpmgrResponseEventArgs e);
		public event OnResponseHandler OnResponse;

		public int Timeout { get; set; }
		public SnmpmgrSNMPVersions SNMPVersion { get; set; }
		public string RemoteHost { get; set; }
		public int RemotePort { get; set; }
		public SNMPObjectList Objects { get; private set; }
		public int ErrorStatus { get; private set; }
		public string ErrorDescription { get; private set; }
		public string User { get; set; }
		public SnmpmgrEncryptionAlgorithms EncryptionAlgorithm { get; set; }
		public string EncryptionPassword { get; set; }
		public SnmpmgrAuthenticationProtocols AuthenticationProtocol { get; set; }
		public string AuthenticationPassword { get; set; }

		static readonly string[] errors = { "noError", "tooBig", "noSuchName", "badValue", "readOnly", "genErr" };
		readonly object sync = new object();
		readonly Socket socket;
		Thread receiver;
		int requestId = new Random().Next(1, 100000);
		int waitingFor;
		byte[] syncReply;
		readonly AutoResetEvent replied = new AutoResetEvent(false);
		volatile bool disposed;

		public Snmpmgr()
		{
			Timeout = 60;
			RemotePort = 161;
			Objects = new SNMPObjectList();
			socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
			socket.EnableBroadcast = true;
			socket.Bind(new IPEndPoint(IPAddress.Any, 0));
		}

		public string Config(string setting)
		{
			return "";
		}

		public void Discover()
		{
			throw new NotSupportedException("SNMP v3 is not supported.");
		}

		public void DoEvents()
		{
		}

		public void SendGetRequest() { Send(0xA0); }
		public void SendGetNextRequest() { Send(0xA1); }

		void Send(byte pduType)
		{
			if (SNMPVersion == SnmpmgrSNMPVersions.snverV3) throw new NotSupportedException("SNMP v3 is not supported.");
			byte[] msg;
			int id;
			lock (sync)
			{
				id = ++requestId;
				waitingFor = Timeout > 0 ? id : 0;
				syncReply = null;
				msg = Ber.Message(SNMPVersion == SnmpmgrSNMPVersions.snverV1 ? 0 : 1,
					Ber.Seq(pduType, Ber.Integer(id), Ber.Integer(0), Ber.Integer(0), Ber.VarBinds(Objects, false)));
				if (receiver == null)
				{
					receiver = new Thread(Receive) { IsBackground = true };
					receiver.Start();
				}
			}
			IPAddress ip;
			if (!IPAddress.TryParse(RemoteHost, out ip))
				ip = Dns.GetHostAddresses(RemoteHost).First(a => a.AddressFamily == AddressFamily.InterNetwork);
			socket.SendTo(msg, new IPEndPoint(ip, RemotePort));
			if (Timeout == 0) return;
			if (!replied.WaitOne(Timeout * 1000))
			{
				lock (sync) waitingFor = 0;
				throw new IPWorksSSNMPException(301, "Timeout");
			}
			lock (sync) Apply(syncReply);
		}

		void Apply(byte[] pdu)
		{
			var p = Ber.Items(pdu);
			ErrorStatus = (int)Ber.Int(p[1].Value);
			ErrorDescription = ErrorStatus < errors.Length ? errors[ErrorStatus] : "error " + ErrorStatus;
			Objects = Ber.ParseVarBinds(p[3].Value);
		}

		void Receive()
		{
			var buf = new byte[65536];
			while (!disposed)
			{
				EndPoint from = new IPEndPoint(IPAddress.Any, 0);
				int n;
				try { n = socket.ReceiveFrom(buf, ref from); }
				catch (Exception) { if (disposed) return; continue; }
				try
				{
					int pos = 0;
					byte tag;
					var msg = Ber.Items(Ber.Read(buf.Take(n).ToArray(), ref pos, out tag));
					byte[] pdu = msg[2].Value;
					int id = (int)Ber.Int(Ber.Items(pdu)[0].Value);
					lock (sync)
					{
						if (id == waitingFor && waitingFor != 0)
						{
							waitingFor = 0;
							syncReply = pdu;
							replied.Set();
						}
						else if (OnResponse != null && Timeout == 0)
						{
							var request = Objects;
							Apply(pdu);
							try { OnResponse(this, new SnmpmgrResponseEventArgs { SourceAddress = ((IPEndPoint)from).Address.ToString(), RequestId = id }); }
							finally { Objects = request; }
						}
					}
				}
				catch (Exception)
				{
				}
			}
		}

		public void Dispose()
		{
			disposed = true;
			socket.Close();
		}
	}

	/// <summary>SNMP agent side: sends traps.</summary>
	public class Snmpagent
	{
		public SnmpagentSNMPVersions SNMPVersion { get; set; }
		public SNMPObjectList Objects { get; private set; }
		readonly DateTime started = DateTime.Now;

		public Snmpagent()
		{
			Objects = new SNMPObjectList();
		}

		public void Reset()
		{
			Objects.Clear();
		}

		/// <summary>A v1 trap (enterprise = trapOid, enterprise-specific) or a v2c trap to host:162, Objects as varbinds.</summary>
		public void SendTrap(string host, string trapOid)
		{
			uint ticks = (uint)((DateTime.Now - started).TotalMilliseconds / 10);
			byte[] msg;
			if (SNMPVersion == SnmpagentSNMPVersions.snmpverV1)
				msg = Ber.Message(0, Ber.Seq(0xA4, Ber.TLV(0x06, Ber.OidBytes(trapOid)), Ber.TLV(0x40, new byte[] { 127, 0, 0, 1 }),
					Ber.Integer(6), Ber.Integer(0), Ber.TLV(0x43, Ber.IntBytes(ticks)), Ber.VarBinds(Objects, true)));
			else if (SNMPVersion == SnmpagentSNMPVersions.snmpverV2c)
			{
				var vbs = new List<SNMPObject>
				{
					new SNMPObject("1.3.6.1.2.1.1.3.0", Ber.IntBytes(ticks), SNMPObjectTypes.otTimeTicks),
					new SNMPObject("1.3.6.1.6.3.1.1.4.1.0", Ber.OidBytes(trapOid), SNMPObjectTypes.otObjectId),
				};
				vbs.AddRange(Objects);
				msg = Ber.Message(1, Ber.Seq(0xA7, Ber.Integer(new Random().Next(1, 100000)), Ber.Integer(0), Ber.Integer(0), Ber.VarBinds(vbs, true)));
			}
			else throw new NotSupportedException("SNMP v3 is not supported.");
			using (var u = new UdpClient()) u.Send(msg, msg.Length, host, 162);
		}

		public void SendSecureTrap(string host, string trapOid, string user, int authAlg, string authPwd, int encAlg, string encPwd)
		{
			throw new NotSupportedException("SNMP v3 is not supported.");
		}
	}

	public class SnmptrapmgrTrapEventArgs : EventArgs
	{
		public string SourceAddress { get; set; }
		public string TrapOID { get; set; }
	}

	/// <summary>Receives v1 and v2c traps on LocalPort while Active.</summary>
	public class Snmptrapmgr
	{
		public delegate void OnTrapHandler(object sender, SnmptrapmgrTrapEventArgs e);
		public event OnTrapHandler OnTrap;
		public int LocalPort { get; set; }
		public SNMPObjectList Objects { get; private set; }
		UdpClient udp;

		public Snmptrapmgr()
		{
			LocalPort = 162;
			Objects = new SNMPObjectList();
		}

		public bool Active
		{
			get { return udp != null; }
			set
			{
				if (value == Active) return;
				if (!value) { udp.Close(); udp = null; return; }
				try { udp = new UdpClient(new IPEndPoint(IPAddress.Any, LocalPort)); }
				catch (SocketException ex) { throw new IPWorksSSNMPException(ex.ErrorCode == 98 || ex.SocketErrorCode == SocketError.AddressAlreadyInUse ? 10048 : ex.ErrorCode, ex.Message); }
				var u = udp;
				new Thread(() => Receive(u)) { IsBackground = true }.Start();
			}
		}

		void Receive(UdpClient u)
		{
			while (true)
			{
				IPEndPoint from = null;
				byte[] data;
				try { data = u.Receive(ref from); }
				catch (Exception) { return; }
				try
				{
					int pos = 0;
					byte tag;
					var msg = Ber.Items(Ber.Read(data, ref pos, out tag));
					byte pduTag = msg[2].Key;
					var pdu = Ber.Items(msg[2].Value);
					string trapOid;
					if (pduTag == 0xA4)
					{
						trapOid = Ber.OidText(pdu[0].Value);
						Objects = Ber.ParseVarBinds(pdu[5].Value);
					}
					else if (pduTag == 0xA7)
					{
						var all = Ber.ParseVarBinds(pdu[3].Value);
						var t = all.FirstOrDefault(o => o.Oid == "1.3.6.1.6.3.1.1.4.1.0");
						trapOid = t != null ? t.Value : null;
						Objects = new SNMPObjectList();
						Objects.AddRange(all.Where(o => o.Oid != "1.3.6.1.6.3.1.1.4.1.0" && o.Oid != "1.3.6.1.2.1.1.3.0"));
					}
					else continue;
					if (OnTrap != null) OnTrap(this, new SnmptrapmgrTrapEventArgs { SourceAddress = from.Address.ToString(), TrapOID = trapOid });
				}
				catch (Exception)
				{
				}
			}
		}
	}
}
