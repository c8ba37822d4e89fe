/*
 * Reads one page counter from a device by SNMP and returns a text log of the request and the
 * response's status, value and error, for checking that the device answers.
 */
using WinIoLibNet;

namespace PSVAgent4s
{
    class MB780JobLogsMonitor
    {
        public const string oidTotalPages = "1.3.6.1.2.1.43.10.2.1.4.1.1";

        internal static string Test(string address)
        {
            string log = "Get total pages count from: " + address + "\r\n";

            using (SnmpMgrUtil snmp = new SnmpMgrUtil(5))
            {
                // The synchronous get asks for just the one counter OID; disposing the manager
                // ends the session after this call.
                SnmpMgrUtil.Response response = snmp.GetSync(address, new string[] { oidTotalPages });
                log += "Response: status=" + response.status + " value=" + response.value + " error=" + response.error + "\r\n";
            }

            return log;
        }
    }
}
