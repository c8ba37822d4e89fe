using System.Collections.Generic;
using System.Net;
using System.Text;
using System.Threading;

namespace PSVAgent4s
{
    /// <summary>
    /// Answers the job-logs HTTP listener: ".../vars?port=P" the port's PJL values, ".../pjl?port=P&amp;request=R" sends a
    /// PJL request to the port's device and answers its values once the device has replied; any other path lists the
    /// monitored ports and their models. Lines are "name,value".
    /// </summary>
    internal static class HttpJobLogs
    {
        public static EnumJobLogsPorts EnumPortsDelegate;
        public static VarVals VarValsDelegate;
        public static JobLogsManager.PjlRequestDelegate UpdatePropertiesDelegate;

        public static void RequestResponse(HttpListenerContext context)
        {
            string path = HttpListen.RequestController(context).TrimEnd('/');
            string action = path.Substring(path.LastIndexOf('/') + 1).ToLower();
            string port = context.Request.QueryString["port"];
            StringBuilder sb = new StringBuilder();

            if (action == "pjl" && port != null && UpdatePropertiesDelegate != null)
            {
                ManualResetEvent answered = new ManualResetEvent(false);
                UpdatePropertiesDelegate(port, context.Request.QueryString["request"] ?? "", c => ((ManualResetEvent)c).Set(), answered);
                if (!answered.WaitOne(60000))
                    sb.Append("Error,No answer from " + port + "\r\n");
                action = "vars";
            }

            if (action == "vars" && port != null && VarValsDelegate != null)
            {
                sb.Append("Port," + port + "\r\n");
                foreach (KeyValuePair<string, string> kv in VarValsDelegate(port))
                    sb.Append(kv.Key + "," + kv.Value + "\r\n");
            }
            else if (EnumPortsDelegate != null)
            {
                foreach (KeyValuePair<string, string> kv in EnumPortsDelegate())
                    sb.Append(kv.Key + "," + kv.Value + "\r\n");
            }
            HttpListen.ResponseWrite(context, sb.ToString(), "text/plain");
        }
    }
}
