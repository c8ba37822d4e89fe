// Stand-in for the Windows service manager as 014_IISConfig calls it. It shadows
// System.ServiceProcess.ServiceController inside the IISConfig namespace, which Mono does not implement.
// The installed services are the keys under HKLM\SYSTEM\CurrentControlSet\Services, as on Windows; an
// installed service counts as running unless its "Start" value is 4 (disabled). Mono's registry keeps key
// names in lower case, so a key's "ServiceName" value, where set, gives the name's case.
using System;
using System.Linq;
using System.ServiceProcess;
using Microsoft.Win32;

namespace IISConfig
{
    public class ServiceController : IDisposable
    {
        const string ServicesKey = @"SYSTEM\CurrentControlSet\Services";

        public ServiceController()
        {
        }

        public ServiceController(string name)
        {
            ServiceName = name;
        }

        public string ServiceName { get; set; }

        public ServiceControllerStatus Status
        {
            get
            {
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(ServicesKey + "\\" + ServiceName))
                {
                    if (key == null)
                        throw new InvalidOperationException("Service " + ServiceName + " was not found on computer '.'.");
                    return Convert.ToInt32(key.GetValue("Start", 2)) == 4 ? ServiceControllerStatus.Stopped : ServiceControllerStatus.Running;
                }
            }
        }

        public static ServiceController[] GetServices()
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(ServicesKey))
            {
                if (key == null)
                    return new ServiceController[0];
                return key.GetSubKeyNames().Select(name =>
                {
                    using (RegistryKey service = key.OpenSubKey(name))
                        return new ServiceController((string)service.GetValue("ServiceName", name));
                }).ToArray();
            }
        }

        public void Close()
        {
        }

        public void Dispose()
        {
        }
    }
}
