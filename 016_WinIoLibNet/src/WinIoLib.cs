using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using System.Threading;

namespace WinIoLibNet
{
    // IOLIBHANDLE structure associated with client handle.
    // Must match client handle definition in iolibdll_c\iolib_export.h
    // and WinIoLib.cs.
    internal class WinIoLib
    {
        #region Legacy API
        public struct IOLIBHANDLE
        {
            public Int32 nPortType;
            public IntPtr uHandle;
        } 
        #endregion

        /// <summary>
        /// Write data to a printer.  Often, printers may need to be paused for writing.  This function can
        /// pause and resume paused printers.  Note that this function is blocking.  It could take a long time to
        /// return, for example if the specified port is paused for writing and you specify a very long timeout.
        /// </summary>
        /// <param name="sDevicePath">device path, e.g. raw port name</param>
        /// <param name="nPortType">type of device/port, see WinIoLibNetPortType</param>
        /// <param name="bData">data to write</param>
        /// <param name="nBytesToWrite">bytes to write</param>
        /// <param name="nTimeoutMS">timeout, in milliseconds</param>
        /// <returns></returns>
        public static WinIoLibNetFxStatus WritePort(string sDevicePath, WinIoLibNetPortType nPortType, byte[] bData, int nBytesToWrite, int nTimeoutMS)
        {
            // Filled by PausePortForWriting with only the printers it actually paused. Those are
            // the only ones resumed below, so queues the user had paused stay paused.
            List<string> listPausedPrinters = new List<string>();//list of printers who we paused
            WinIoLibNetFxStatus nStatus = WinIoLibNetFxStatus.Success;//successfully pause this device for writing, then resume printing

            if (!(sDevicePath == null || sDevicePath.Length == 0)) {
                // Check for data is less than buffer.
                if (bData.Length >= nBytesToWrite) { nStatus = WinIoLibNetFxStatus.Success; }
                else { nStatus = WinIoLibNetFxStatus.InvalidParameter; }
            }  else { nStatus = WinIoLibNetFxStatus.InvalidParameter; }

            if (nStatus == WinIoLibNetFxStatus.Success)
            {
                // On failure this may still have paused some printers, and those are in the list
                // and get resumed below.
                nStatus = WinIoLib.PausePortForWriting(sDevicePath, nPortType, ref listPausedPrinters);//if a printer is busy, pause it
            }

            if (nStatus == WinIoLibNetFxStatus.Success)
            {
                nStatus = (WinIoLibNetFxStatus)WinIoLibPinvoke.IOLib_WritePort(sDevicePath,(int)nPortType,bData,nBytesToWrite,nTimeoutMS);
            }

            //if they were paused, resume them
            foreach (string sPausedPrinter in listPausedPrinters)
            {
                // Runs whatever the pause or write status was, so a failed write never leaves
                // queues paused by this call.
                WinIoLibPinvoke.IOLib_ResumePrinter(sPausedPrinter);
            }

            return nStatus;
        }

        public static WinIoLibNetFxStatus WritePortWithRetry(string sDevicePath, WinIoLibNetPortType nPortType, byte[] bData, int nBytesToWrite, int nTimeoutMS, int iPauseMS)
        {
            // The loop counts elapsed time only by the pauses. With nTimeoutMS 3000 and iPauseMS
            // 500 that is at most 6 attempts, each of which can itself wait up to nTimeoutMS. An
            // iPauseMS of zero or less never advances i.
            for (int i = 0; i < nTimeoutMS; i += iPauseMS)
            {
                WinIoLibNetFxStatus nStatus = WritePort(sDevicePath, nPortType, bData, nBytesToWrite, nTimeoutMS);

                // Only a busy device is retried. Success and every other failure return at once.
                if (nStatus != WinIoLibNetFxStatus.DeviceIsBusy)
                    return nStatus;

                Thread.Sleep(iPauseMS);
            }

            return WinIoLibNetFxStatus.DeviceIsBusy;
        }

        public static WinIoLibNetFxStatus PausePortForWriting(string sDevicePath, WinIoLibNetPortType nPortType, ref List<string> listPausedPrinters)
        {
            WinIoLibNetFxStatus nStatus = WinIoLibNetFxStatus.Success;//successfully pause this device for writing
            byte[] szPortName = new byte[256];
            string sDelimiter = "<;>";
            string sPortName = null;
            string[] asPrinterNames = null;
            IntPtr pPrinterNames = IntPtr.Zero;
            IntPtr pRequiredLenBytes = IntPtr.Zero;
            string sPrinterNames = null;

            //printers who we paused, don't add to the list until IOLib_PausePrinter succeeds
            listPausedPrinters.Clear();

            if (string.IsNullOrEmpty(sDevicePath))
            {
                nStatus = WinIoLibNetFxStatus.InvalidParameter; //bad parms
            }

            //first, get the port name from the device path
            if (nStatus == WinIoLibNetFxStatus.Success)
            {
                nStatus = (WinIoLibNetFxStatus)(WinIoLibPinvoke.IOLib_PortNameFromDevicePath(sDevicePath, (int)nPortType, szPortName, (uint)szPortName.Length));
                if (nStatus == WinIoLibNetFxStatus.Success)
                {
                    // The whole 256-byte buffer is decoded, so any NUL padding after the name
                    // stays in sPortName.
                    sPortName = Encoding.ASCII.GetString(szPortName);
                }
            }

            //find out which printers are loaded on the specified port
            if (nStatus == WinIoLibNetFxStatus.Success)
            {
                // Receives a 32-bit length written by the native call. It is freed after the
                // lookup whatever the result.
                pRequiredLenBytes = Marshal.AllocHGlobal(4);
                pPrinterNames = IntPtr.Zero;

                nStatus = (WinIoLibNetFxStatus)(WinIoLibPinvoke.IOLib_GetAllPrinterNames(sPortName, sDelimiter, ref pPrinterNames, pRequiredLenBytes));
                if (nStatus == WinIoLibNetFxStatus.Success)
                {
                    Int32 nRequiredLenBytes = Marshal.ReadInt32(pRequiredLenBytes);
                    Int32 nPrinterNamesLength = Marshal.ReadInt32(pRequiredLenBytes);

                    // A zero length means no printers use the port. asPrinterNames then stays null
                    // and nothing is paused.
                    if (nPrinterNamesLength > 0)
                    {
                        sPrinterNames = Marshal.PtrToStringAnsi(pPrinterNames);
                        // Names come back joined by "<;>", for example "A<;>B" gives two names.
                        // StringSplitOptions.None keeps empty entries.
                        asPrinterNames = sPrinterNames.Split(new[] { sDelimiter }, StringSplitOptions.None);

                        //free the buffer
                        Marshal.FreeCoTaskMem(pPrinterNames);
                    }
                }
                Marshal.FreeHGlobal(pRequiredLenBytes);
            }

            //if we've got the list of printers, pause any that are not already paused and are printing to the port
            if (nStatus == WinIoLibNetFxStatus.Success)
            {
                bool bOkay = WinIoLibPinvoke.IOLib_OkayToSendPJLToDevice(sDevicePath, (int)nPortType);
                if (!bOkay)//if not okay to send PJL
                {
                    // A device that cannot take PJL right now is reported as busy before any queue
                    // is paused, which lets WritePortWithRetry try again.
                    nStatus = WinIoLibNetFxStatus.DeviceIsBusy;
                }
                
                if (nStatus == WinIoLibNetFxStatus.Success)//okay to send PJL
                {
                    if (asPrinterNames != null)//they have printers who are using this port
                    {
                        foreach (string sPrinterName in asPrinterNames)
                        {
                            // After the first pause failure the rest of the printers are skipped,
                            // but the ones already paused stay in the list for the caller to
                            // resume.
                            if (nStatus == WinIoLibNetFxStatus.Success)
                            {
                                if (!WinIoLibPinvoke.IOLib_IsPrinterPaused(sPrinterName))
                                {
                                    bool bSentOkay = WinIoLibPinvoke.IOLib_PausePrinter(sPrinterName);
                                    nStatus = (bSentOkay ? WinIoLibNetFxStatus.Success : WinIoLibNetFxStatus.CouldNotPauseDevice);
                                    if (nStatus == WinIoLibNetFxStatus.Success)
                                    {
                                        listPausedPrinters.Add(sPrinterName);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return nStatus;
        }

        // Read into specified buffer.
        public static WinIoLibNetFxStatus ReadPort(string sDevicePath, Byte[] readBuf, UInt32 iReadBufSize, out int iBytesRead, UInt32 iWaitMS, WinIoLibNetPortType portType)
        {
            IntPtr pReadStatus = Marshal.AllocHGlobal(4);
            int bytesRead = WinIoLibPinvoke.IOLib_ReadPort(sDevicePath, (int)portType, readBuf, iReadBufSize, pReadStatus, iWaitMS);
            // The byte count comes from the status cell. The native return value is the status
            // code.
            iBytesRead = Marshal.ReadInt32(pReadStatus);    // bytes read
            // A count larger than the buffer is treated as nothing read, so callers never index
            // past readBuf.
            if (iBytesRead > iReadBufSize) iBytesRead = 0;  // don't cause overrun with crazy values

            Marshal.FreeHGlobal(pReadStatus);
            return (WinIoLibNetFxStatus) bytesRead;
        }

        public static IntPtr OpenPort(string devicePath, WinIoLibNetPortType portType)
        {
            // Open a port and get a handle, which is pointed to by the returned IntPtr.
            IOLIBHANDLE lh = new IOLIBHANDLE();
            lh.nPortType = 0;
            lh.uHandle = IntPtr.Zero;
            int nLen = Marshal.SizeOf(typeof(IOLIBHANDLE));
            // The handle block is unmanaged and belongs to the caller until ClosePort frees it. If
            // opening fails, the exception is thrown without freeing it.
            IntPtr pHandle = Marshal.AllocHGlobal(nLen);
            Marshal.StructureToPtr(lh, pHandle, false);
            bool bRet = WinIoLibPinvoke.IOLib_OpenPort(devicePath, (int)portType, pHandle);
            if (!bRet)
            {
                throw new ApplicationException("Opening port failed");
            }
            return pHandle;
        }

        public static void ClosePort(IntPtr phandleInfo)
        {
            WinIoLibPinvoke.IOLib_ClosePort(phandleInfo);
            // Frees the block from OpenPort, so the pointer must not be used or closed again
            // afterwards.
            Marshal.FreeHGlobal(phandleInfo);
        }

        public static string[] DiscoverPorts(WinIoLibNetPortType portType)
        {
            const string sDelimiter = "<;>";
            IntPtr pDest = new IntPtr();
            IntPtr pPortsCntAlloc = Marshal.AllocHGlobal(4);
            IntPtr pPortsCnt = pPortsCntAlloc;

            // Any port type other than USB or LPT is not discovered and yields an empty array.
            bool bRet = portType == WinIoLibNetPortType.USB ? WinIoLibPinvoke.IOLib_Discovery_USB(sDelimiter, ref pDest, ref pPortsCnt)
                      : portType == WinIoLibNetPortType.LPT ? WinIoLibPinvoke.IOLib_Discovery_LPT(sDelimiter, ref pDest, ref pPortsCnt) : false;

            // The count is taken from the pointer value itself, which the native call updates by
            // reference, and not read from the memory it points to.
            int portsCnt = pPortsCnt.ToInt32();

            Marshal.FreeHGlobal(pPortsCntAlloc);

            if (bRet && portsCnt > 0)
            {
                string msg = Marshal.PtrToStringAnsi(pDest);

                Marshal.FreeCoTaskMem(pDest);

                if (!string.IsNullOrEmpty(msg))
                {
                    return msg.Split(new[] { sDelimiter }, StringSplitOptions.None);
                }                
            }

            return new string[]{};
        }

        public static WinIoLibNetFxStatus QueryDeviceID(string sDevicePath, out string sResponse)
        {
            byte[] szResponse = new byte[2048];
            IntPtr pRequiredStringSizeChars = Marshal.AllocHGlobal(4);
            WinIoLibNetFxStatus nStatus = (WinIoLibNetFxStatus)WinIoLibPinvoke.IOLib_QueryDeviceID(sDevicePath, szResponse, (uint)szResponse.Length, pRequiredStringSizeChars);
            Int32 nStringLenBytes = Marshal.ReadInt32(pRequiredStringSizeChars);

            // The reported size includes the terminating NUL, so one byte is dropped. A size of 25
            // gives a 24-character ID. A size of 1 or less, or a failed query, gives null.
            sResponse = (nStatus == WinIoLibNetFxStatus.Success && nStringLenBytes > 1 ? Encoding.ASCII.GetString(szResponse, 0, nStringLenBytes - 1) : null);
  
            Marshal.FreeHGlobal(pRequiredStringSizeChars);

            return nStatus;
        }
    }
}
