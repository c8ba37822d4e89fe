/*
 * Adds a ProductType extension on OperatingSystem that reads the product-type byte from the
 * Windows version structure filled by GetVersionEx, which is fetched once and cached. The local
 * ExtensionAttribute lets extension-method syntax compile on frameworks that lack that attribute.
 */
namespace System.Runtime.CompilerServices
{
    public class ExtensionAttribute : Attribute
    {
    }
}

namespace System
{
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// Operating system product types, implemented so that they work with all .NET versions.
    /// </summary>
    public enum OSProductType
    {
        /// <summary>
        /// The values equal the native product-type byte, so ProductType can cast it directly.
        /// </summary>
        Workstation = 1,
        DomainController = 2,
        Server = 3
    }

    /// <summary>
    /// This defines utility functions needed to to work with different OS versions
    /// </summary>
    public static class OperatingSystemExtension
    {

        #region Private objects

        #region Imports

        /// <summary>
        /// Field order, sizes and the 128-character inline string must match the native extended
        /// version structure, because it is marshalled sequentially.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private class OSVersionInfoEx
        {
            public int dwOSVersionInfoSize;
            public int dwMajorVersion;
            public int dwMinorVersion;
            public int dwBuildNumber;
            public int dwPlatformId;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)] public string szCSDVersion;
            public Int16 wServicePackMajor;
            public Int16 wServicePackMinor;
            public Int16 wSuiteMask;
            public byte wProductType;
            public byte wReserved;
        }

        [DllImport("kernel32")]
        private static extern bool GetVersionEx(
          [In, Out] OSVersionInfoEx osvi);

        #endregion Imports

        private static OSVersionInfoEx _VersionInfoEx;
        /// <summary>
        /// The size field must be set before the call so the API fills the extended layout. A
        /// failed call throws and leaves the cached structure unset, so it is fetched again on the
        /// next access.
        /// </summary>
        private static OSVersionInfoEx VersionInfoEx
        {
            get
            {
                if (_VersionInfoEx == null)
                {
                    _VersionInfoEx = new OSVersionInfoEx();
                    _VersionInfoEx.dwOSVersionInfoSize = Marshal.SizeOf(typeof(OSVersionInfoEx));
                    if (!GetVersionEx(_VersionInfoEx))
                    {
                        throw new PlatformNotSupportedException("Failed to retrieve information about the current operating system.");
                    }
                }

                return _VersionInfoEx;
            }
        }


        #endregion Private Objects


        #region Public Methods

        public static OSProductType ProductType(this OperatingSystem os)
        {
            return (OSProductType)VersionInfoEx.wProductType;
        }
        #endregion
    }
}
