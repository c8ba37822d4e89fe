/*
 * Declares P/Invoke entry points into the native WinIoLibApi.dll for pausing and resuming Windows
 * printers, opening, writing and reading device ports, and discovering USB and LPT devices. Every
 * member is a static extern with no managed logic. Every string parameter is marshaled as an ANSI
 * char pointer, and port types are passed as plain ints in the order of WinIoLibNetPortType.
 */
using System;
using System.Runtime.InteropServices;

namespace WinIoLibNet
{
	public class WinIoLibPinvoke
	{
		// C# callable functions

		[DllImport("WinIoLibApi.dll")]
		public static extern bool IOLib_PausePrinter([MarshalAs(UnmanagedType.LPStr)] string sWindowsPrinterName);
		
		/// <summary>
		/// With no MarshalAs on the return, bool is marshaled as a 4-byte Win32 BOOL.
		/// </summary>
		[DllImport("WinIoLibApi.dll")]
		public static extern bool IOLib_IsPrinterPaused([MarshalAs(UnmanagedType.LPStr)] string sWindowsPrinterName);
										
		[DllImport("WinIoLibApi.dll")]
		public static extern bool IOLib_ResumePrinter([MarshalAs(UnmanagedType.LPStr)] string sWindowsPrinterName);
		
		/// <summary>
		/// pHandleInfo is a raw IntPtr, so the marshaler neither allocates nor frees the memory it
		/// points to; the caller owns it.
		/// </summary>
		[DllImport("WinIoLibApi.dll")]
		public static extern bool IOLib_OpenPort ([MarshalAs(UnmanagedType.LPStr)] string sDevicePath, int nPortType, IntPtr pHandleInfo);
				
		[DllImport("WinIoLibApi.dll")]
		public static extern bool IOLib_ClosePort(IntPtr pHandleInfo);
		
		/// <summary>
		/// [In] copies the array to native code only; the marshaler does not check nBytesToWrite
		/// against pData.Length.
		/// </summary>
		[DllImport("WinIoLibApi.dll")]
		public static extern int IOLib_WritePort ([MarshalAs(UnmanagedType.LPStr)] string pszDevicePath, int nPortType, 
							  [In] byte[] pData, int nBytesToWrite, int nWaitMs);
		
		[DllImport("WinIoLibApi.dll")]
		public static extern int IOLib_WritePortEx (IntPtr phandleInfo, [In] byte[] pData, int nBytesToWrite, int nWaitMs);
		
		/// <summary>
		/// [In, Out] copies readBuf back after the call; pnBytesRead must point to caller-supplied
		/// memory for the count.
		/// </summary>
		[DllImport("WinIoLibApi.dll")]
		public static extern int IOLib_ReadPort ([MarshalAs(UnmanagedType.LPStr)] string pszDevicePath, int nPortType, 
						 [In, Out] byte[] readBuf, uint nReadBufSize, IntPtr pnBytesRead,	uint nWaitMS);
		
		[DllImport("WinIoLibApi.dll")]
		public static extern bool IOLib_OkayToSendPJLToDevice ([MarshalAs(UnmanagedType.LPStr)] string sDevicePath, int nPortType);
		
		[DllImport("WinIoLibApi.dll")]
		public static extern int IOLib_PortNameFromDevicePath([MarshalAs(UnmanagedType.LPStr)] string pszDevicePath, int nPortType, [In, Out] byte[] pPortNameBuf, uint nBufSize);
		
		/// <summary>
		/// Through ref, the native side can replace pPrinterNames with a pointer of its own, while
		/// pnFound stays a raw pointer.
		/// </summary>
		[DllImport("WinIoLibApi.dll")]
		public static extern int IOLib_GetAllPrinterNames([MarshalAs(UnmanagedType.LPStr)] string sPortName, [MarshalAs(UnmanagedType.LPStr)] string sSeparator, [In, Out] ref IntPtr pPrinterNames, IntPtr pnFound);
		
		/// <summary>
		/// Here found is passed by ref, unlike pnFound in IOLib_GetAllPrinterNames.
		/// </summary>
		[DllImport("WinIoLibApi.dll")]
		public static extern bool IOLib_Discovery_USB([MarshalAs(UnmanagedType.LPStr)] string pszSeparator, [In, Out] ref IntPtr pUSBArray, ref IntPtr found);
		
		[DllImport("WinIoLibApi.dll")]
		public static extern bool IOLib_Discovery_LPT([MarshalAs(UnmanagedType.LPStr)] string pszSeparator, [In, Out] ref IntPtr pUSBArray, ref IntPtr found);
		
		[DllImport("WinIoLibApi.dll")]
		public static extern bool GetDevicePropertiesFromDevicePath ([MarshalAs(UnmanagedType.LPStr)] string printer, [In, Out] ref IntPtr pString);
		
		[DllImport("WinIoLibApi.dll")]
		public static extern int IOLib_QueryDeviceID([MarshalAs(UnmanagedType.LPStr)] string pszDevicePath, [In, Out] byte[] pPortNameBuf, uint nBufSize, IntPtr pnBytesRead);
		
		[DllImport("WinIoLibApi.dll")]
		public static extern bool IOLib_WillPrinterRespondToPjl( [MarshalAs(UnmanagedType.LPStr)] string pszDevicePath, int nPortType);
	}
}
