/*
 * Opens a USB device by its interface path, binds WinUSB to it, then scans interface settings 0
 * and 1 to record pipe IDs and give each pipe a short-packet and timeout policy. The constructor
 * does all of this: it opens the file handle and, if valid, calls InitializeDevice with a 2000 ms
 * pipe timeout, whose result and DeviceInfo it does not keep. CloseHandle frees the WinUSB handle
 * before closing the file handle and runs from Dispose or the finalizer. WinUSBHandle wraps the
 * interface handle as a SafeHandle.
 */
using System;
using Microsoft.Win32.SafeHandles;
using System.Security.Permissions;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;

namespace RenvoLor
{
    internal class WinUSB : IDisposable
    {
        /// <summary>
        /// WinUsb_Initialize is bound to this handle, so it has to stay open while m_winusbHandle
        /// is used.
        /// </summary>
        internal SafeFileHandle m_deviceHandle;
        internal WinUSBHandle m_winusbHandle;

        private bool IsWindows81
        {
            get
            {
                Version osVersion = Environment.OSVersion.Version;
                // True for 6.3 or any later major version: 6.2 gives false, 10.0 gives true.
                return ((osVersion.Major == 6) && (osVersion.Minor >= 3)) || (osVersion.Major > 6);
            }
        }

        internal WinUSB(string path)
        {
            m_winusbHandle = new WinUSBHandle();
            m_deviceHandle = GetHandle(path);
            // On an invalid file handle, CloseHandle runs at once and both handles stay invalid;
            // m_deviceHandle.IsInvalid shows the outcome.
            if (!m_deviceHandle.IsInvalid)
            {
                DeviceInfo deviceInfo = new DeviceInfo();
                InitializeDevice(m_deviceHandle, ref m_winusbHandle, ref deviceInfo, 2000);
            }
            else CloseHandle(m_deviceHandle, m_winusbHandle);
        }

        public void Dispose()
        {
            CloseHandle(m_deviceHandle, m_winusbHandle);
            GC.SuppressFinalize(this);
        }

        ~WinUSB()
        {
            // Runs the same close path as Dispose.
            Dispose();
        }

        // Close the device and WINUSB handles
        // Receives: Device handle, WinUSB interface handle
        internal void CloseHandle(SafeFileHandle deviceHandle, WinUSBHandle winusbHandle)
        {
            try
            {
                // The WinUSB handle was made on top of the device handle, so it is freed first; a
                // null device handle is skipped.
                if (!winusbHandle.IsInvalid)
                {
                    WinUSBNative.WinUsb_Free(winusbHandle.GetHandle());
                    winusbHandle.Close();
                }

                if (deviceHandle != null && !deviceHandle.IsInvalid)
                {
                    deviceHandle.Close();
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        internal SafeFileHandle GetHandle(string path)
        {
            try
            {
                // Access, share, creation and flag values are passed as given; the constructor
                // tests the returned handle's IsInvalid rather than catching an exception.
                return WinUSBFile.CreateFile(path,
                   0xC0000000u,
                   3,
                   IntPtr.Zero,
                   3,
                   0x40000000,
                   IntPtr.Zero);
            }
            catch (Exception)
            {
                throw;
            }
        }

        // Retrieve information about the device, its pipes and configure each endpoint
        // Receives: Handle from GetHandle, Handle from CreateFile
        // Returns: Boolean
        internal bool InitializeDevice(SafeFileHandle deviceHandle, ref WinUSBHandle winusbHandle, ref DeviceInfo deviceInfo, uint pipeTimeout)
        {
            try
            {
                // Two slots because only settings 0 and 1 are queried; pipeInformation is indexed
                // by setting, so each endpoint reuses the same slot before being classified.
                WinUSBNative.USB_INTERFACE_DESCRIPTOR[] usbInterfaceDescriptor = new WinUSBNative.USB_INTERFACE_DESCRIPTOR[2];
                WinUSBNative.WINUSB_PIPE_INFORMATION[] pipeInformation = new WinUSBNative.WINUSB_PIPE_INFORMATION[2];
                // If this fails, nothing else runs and false is returned.
                bool isDeviceInitialized = WinUSBNative.WinUsb_Initialize(deviceHandle, ref winusbHandle);
                if (isDeviceInitialized)
                {
                    // A failed query sets the flag false but the loop still moves on to i = 1, so
                    // the result reflects the last query or SetCurrentAlternateSetting.
                    for (int i = 0; i <= 1; i++)
                    {
                        isDeviceInitialized = WinUSBNative.WinUsb_QueryInterfaceSettings(winusbHandle, (Byte)i, ref usbInterfaceDescriptor[i]);
                        if (isDeviceInitialized)
                        {
                            // Runs bNumEndpoints times; with zero endpoints the bound is -1 and
                            // the body is skipped.
                            for (int j = 0; j <= usbInterfaceDescriptor[i].bNumEndpoints - 1; j++)
                            {
                                WinUSBNative.WinUsb_QueryPipe(winusbHandle, (byte)i, Convert.ToByte(j), ref pipeInformation[i]);
                                // Classified by pipe type and the ID's direction bit; a later pipe
                                // of the same kind overwrites the stored ID. & evaluates both
                                // sides, with the same result as &&.
                                if ((pipeInformation[i].PipeType == WinUSBNative.USBD_PIPE_TYPE.UsbdPipeTypeBulk) & UsbEndpointDirectionIn(pipeInformation[i].PipeId))
                                {
                                    deviceInfo.BulkInPipe = pipeInformation[i].PipeId;
                                    // Convert.ToByte(false) is 0 and selects the byte overload;
                                    // the uint timeout selects the other overload.
                                    this.SetPipePolicy(winusbHandle, deviceInfo.BulkInPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.IGNORE_SHORT_PACKETS), Convert.ToByte(false));
                                    this.SetPipePolicy(winusbHandle, deviceInfo.BulkInPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.PIPE_TRANSFER_TIMEOUT), pipeTimeout);
                                }
                                else if ((pipeInformation[i].PipeType == WinUSBNative.USBD_PIPE_TYPE.UsbdPipeTypeBulk) & UsbEndpointDirectionOut(pipeInformation[i].PipeId))
                                {
                                    deviceInfo.BulkOutPipe = pipeInformation[i].PipeId;
                                    this.SetPipePolicy(winusbHandle, deviceInfo.BulkOutPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.IGNORE_SHORT_PACKETS), Convert.ToByte(false));
                                    this.SetPipePolicy(winusbHandle, deviceInfo.BulkOutPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.PIPE_TRANSFER_TIMEOUT), pipeTimeout);
                                }
                                else if ((pipeInformation[i].PipeType == WinUSBNative.USBD_PIPE_TYPE.UsbdPipeTypeInterrupt) & UsbEndpointDirectionIn(pipeInformation[i].PipeId))
                                {
                                    deviceInfo.InterruptInPipe = pipeInformation[i].PipeId;
                                    this.SetPipePolicy(winusbHandle, deviceInfo.InterruptInPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.IGNORE_SHORT_PACKETS), Convert.ToByte(false));
                                    this.SetPipePolicy(winusbHandle, deviceInfo.InterruptInPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.PIPE_TRANSFER_TIMEOUT), pipeTimeout);
                                }
                                else if ((pipeInformation[i].PipeType == WinUSBNative.USBD_PIPE_TYPE.UsbdPipeTypeInterrupt) & UsbEndpointDirectionOut(pipeInformation[i].PipeId))
                                {
                                    deviceInfo.InterruptOutPipe = pipeInformation[i].PipeId;
                                    this.SetPipePolicy(winusbHandle, deviceInfo.InterruptOutPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.IGNORE_SHORT_PACKETS), Convert.ToByte(false));
                                    this.SetPipePolicy(winusbHandle, deviceInfo.InterruptOutPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.PIPE_TRANSFER_TIMEOUT), pipeTimeout);
                                }
                                else if ((pipeInformation[i].PipeType == WinUSBNative.USBD_PIPE_TYPE.UsbdPipeTypeIsochronous) & UsbEndpointDirectionIn(pipeInformation[i].PipeId))
                                {
                                    deviceInfo.IsochronousInPipe = pipeInformation[i].PipeId;
                                    this.SetPipePolicy(winusbHandle, deviceInfo.IsochronousInPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.IGNORE_SHORT_PACKETS), Convert.ToByte(false));
                                    this.SetPipePolicy(winusbHandle, deviceInfo.IsochronousInPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.PIPE_TRANSFER_TIMEOUT), pipeTimeout);
                                }
                                else if ((pipeInformation[i].PipeType == WinUSBNative.USBD_PIPE_TYPE.UsbdPipeTypeIsochronous) & UsbEndpointDirectionOut(pipeInformation[i].PipeId))
                                {
                                    deviceInfo.IsochronousOutPipe = pipeInformation[i].PipeId;
                                    this.SetPipePolicy(winusbHandle, deviceInfo.IsochronousOutPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.IGNORE_SHORT_PACKETS), Convert.ToByte(false));
                                    this.SetPipePolicy(winusbHandle, deviceInfo.IsochronousOutPipe, Convert.ToUInt32(WinUSBNative.POLICY_TYPE.PIPE_TRANSFER_TIMEOUT), pipeTimeout);
                                }
                            }
                            // After setting 1's endpoints are scanned, it is made current; this
                            // result replaces the query result.
                            if (i == 1) isDeviceInitialized = WinUSBNative.WinUsb_SetCurrentAlternateSetting(winusbHandle, usbInterfaceDescriptor[1].bAlternateSetting);
                        }
                    }
                }
                return isDeviceInitialized;
            }
            catch (Exception)
            {
                throw;
            }
        }

        // Set a policy for a pipe
        // Receives: WinUSB handle, Policy type, policy value
        // Returns: Boolean
        private bool SetPipePolicy(WinUSBHandle winusbHandle, byte pipeId, uint policyType, byte value)
        {
            try
            {
                bool ret = false;

                // Returns false without calling WinUSB when the handle is invalid; the value goes
                // by reference with a length of 1.
                if (!winusbHandle.IsInvalid)
                {
                    ret = WinUSBNative.WinUsb_SetPipePolicy(winusbHandle, pipeId, policyType, 1, ref value);
                }

                return ret;
            }
            catch (Exception)
            {
                throw;
            }
        }

        // Overloaded method
        private bool SetPipePolicy(WinUSBHandle winusbHandle, byte pipeId, uint policyType, uint value)
        {
            try
            {
                bool ret = false;

                // Same checks and length of 1 as the byte overload, for uint values such as the
                // transfer timeout.
                if (!winusbHandle.IsInvalid)
                {
                    ret = WinUSBNative.WinUsb_SetPipePolicy(winusbHandle, pipeId, policyType, 1, ref value);
                }

                return ret;
            }
            catch (Exception)
            {
                throw;
            }
        }

        // Determine whether a USB pipe is IN (read) or OUT (write) using the high
        // order bit of the pipe ID: 1=input, 0=output
        // Receives: Pipe address
        // Returns: Boolean
        private bool UsbEndpointDirectionIn(int endpointAddress)
        {
            try
            {
                bool ret = false;
                // 0x81 & 0x80 = 0x80 gives true; 0x02 gives false.
                if ((endpointAddress & 0x80) == 0x80) ret = true;
                return ret;
            }
            catch (Exception)
            {
                throw;
            }
        }

        private bool UsbEndpointDirectionOut(int endpointAddress)
        {
            try
            {
                bool ret = false;
                // Inverse test: 0x02 gives true, 0x81 false.
                if ((endpointAddress & 0x80) == 0) ret = true;
                return ret;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// InitializeDevice fills the pipe fields for the kinds it finds; the rest stay 0.
        /// DeviceSpeed is not assigned in InitializeDevice.
        /// </summary>
        internal class DeviceInfo
        {
            internal Byte BulkInPipe;
            internal Byte BulkOutPipe;
            internal Byte InterruptInPipe;
            internal Byte InterruptOutPipe;
            internal Byte IsochronousInPipe;
            internal Byte IsochronousOutPipe;
            internal uint DeviceSpeed;
        }
    }

    /// <summary>
    /// Passed by ref to WinUsb_Initialize in InitializeDevice; its IsInvalid override treats zero
    /// and -1 as invalid.
    /// </summary>
    [SecurityPermission(SecurityAction.InheritanceDemand, UnmanagedCode = true)]
    [SecurityPermission(SecurityAction.Demand, UnmanagedCode = true)]
    internal sealed class WinUSBHandle : Microsoft.Win32.SafeHandles.SafeHandleZeroOrMinusOneIsInvalid
    {
        /// <summary>
        /// base(true) marks the handle as owned; it starts at zero, so IsInvalid is true until a
        /// value is stored.
        /// </summary>
        internal WinUSBHandle() : base(true)
        {
            SetHandle(handle);
            handle = IntPtr.Zero;
        }

        ///<summary>
        /// When overridden in a derived class, executes the code required to free the handle.
        ///</summary>
        ///<returns>
        ///true if the handle is released successfully; otherwise, in the event of a catastrophic failure, false. In this case, it generates a releaseHandleFailed MDA Managed Debugging Assistant.
        ///</returns>
        [ReliabilityContract(Consistency.WillNotCorruptState, Cer.MayFail)]
        protected override bool ReleaseHandle()
        {
            if (!(IsInvalid))
                this.handle = IntPtr.Zero;
            return WinUSBNative.WinUsb_Free(this.handle);
        }

        public override bool IsInvalid
        {
            get
            {
                if (handle == IntPtr.Zero) return true;
                if (handle == new IntPtr(-1)) return true;
                return false;
            }
        }

        /// <summary>
        /// Supplies the raw value to WinUsb_Free in CloseHandle, which tests IsInvalid first so
        /// this never throws there.
        /// </summary>
        public IntPtr GetHandle()
        {
            if (this.IsInvalid)
                throw new Exception("The handle is invalid.");
            else return handle;
        }
    }
}
