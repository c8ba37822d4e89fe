using System;
using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Threading.Tasks;

namespace PSVCore2.Remoting
{
	[Serializable]
	public class IpcMessageResponse
	{
		public IpcMessageResponse(string status, string[] message)
		{
			Status = status;
			Message = message;
		}

		public string Status { get; set; }
		public string[] Message { get; set; }
	}

	public class IpcMessageReceivedEventArgs : EventArgs
	{
		public string Action { get; set; }
		public string[] Message { get; set; }
		public string SenderListeningPortName { get; set; }
		public IpcMessageResponse Response { get; set; }
	}

	/// <summary>
	/// The object a listening process publishes on its IPC port.
	/// </summary>
	public class IpcEndpoint : MarshalByRefObject
	{
		internal const string ObjectUri = "PSVCore2.Remoting";

		public IpcMessageResponse Receive(string action, string[] message, string senderListeningPortName)
		{
			return IpcListener.Dispatch(action, message, senderListeningPortName);
		}

		public override object InitializeLifetimeService()
		{
			return null;
		}
	}

	public static class IpcListener
	{
		public static event EventHandler<IpcMessageReceivedEventArgs> MessageReceived;
		public static string ListeningPortName { get; private set; }
		static IpcServerChannel channel;

		public static void Start(string portName, TimeSpan timeout)
		{
			IDictionary props = new Hashtable();
			props["portName"] = portName;
			props["name"] = "PSVCore2.Remoting.Server." + portName;
			props["exclusiveAddressUse"] = false;
			channel = new IpcServerChannel(props, null);
			ChannelServices.RegisterChannel(channel, false);
			IpcSender.EnsureClientChannel();
			RemotingConfiguration.RegisterWellKnownServiceType(typeof(IpcEndpoint), IpcEndpoint.ObjectUri, WellKnownObjectMode.Singleton);
			ListeningPortName = portName;
		}

		public static void Stop()
		{
			if (channel == null) return;
			channel.StopListening(null);
			ChannelServices.UnregisterChannel(channel);
			channel = null;
			ListeningPortName = null;
		}

		internal static IpcMessageResponse Dispatch(string action, string[] message, string senderListeningPortName)
		{
			var e = new IpcMessageReceivedEventArgs { Action = action, Message = message, SenderListeningPortName = senderListeningPortName };
			var handler = MessageReceived;
			if (handler != null) handler(null, e);
			return e.Response;
		}
	}

	public static class IpcSender
	{
		static readonly object _lock = new object();
		static bool clientRegistered;

		internal static void EnsureClientChannel()
		{
			lock (_lock)
			{
				if (clientRegistered) return;
				IDictionary props = new Hashtable();
				props["name"] = "PSVCore2.Remoting.Client";
				ChannelServices.RegisterChannel(new IpcClientChannel(props, null), false);
				clientRegistered = true;
			}
		}

		/// <summary>
		/// Sends one action to the process listening on portName and returns its answer; throws on timeout.
		/// </summary>
		public static IpcMessageResponse SendMessage(string portName, string action, string[] message, string senderListeningPortName, TimeSpan timeout)
		{
			EnsureClientChannel();
			string sender = senderListeningPortName ?? IpcListener.ListeningPortName;
			var endpoint = (IpcEndpoint)Activator.GetObject(typeof(IpcEndpoint), "ipc://" + portName + "/" + IpcEndpoint.ObjectUri);
			var call = Task.Run(() => endpoint.Receive(action, message, sender));
			try
			{
				if (!call.Wait(timeout))
					throw new TimeoutException("IPC " + portName + " " + action + ": no answer within " + timeout);
			}
			catch (AggregateException ae)
			{
				throw ae.InnerException;
			}
			return call.Result;
		}
	}
}
