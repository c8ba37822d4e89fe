/*
 * Settings for one watched port: its address, device model, port type and monitoring level.
 */
using WinIoLibNet;



using PSVCore;
using OKIPSVInterface;

namespace PSVAgent4s
{
    public class MonitoredPort
    {
        public string portAddress;
        public string deviceModel;
        /// <summary>
        /// New ports default to RAW and to status-only monitoring.
        /// </summary>
        public WinIoLibNetPortType type = WinIoLibNetPortType.RAW;
        public Levels level = Levels.Status;

        public enum Levels
        {
            Status,
            StatusAndJobLogs
        }

    }
}
