// RenvoLor's own declarations that the graph, Sensoray and WinUSB code use: the decoder and helper
// filter classes, the LAV and kernel-streaming interfaces, and the Windows API entry points
// (user32, kernel32, winusb, setupapi). The filter classes are stand-ins: no filter is registered
// here, so creating one fails as Windows does for a filter that is not installed.
using System;
using System.Runtime.InteropServices;
using DirectShowLib;
using Microsoft.Win32.SafeHandles;

namespace RenvoLor
{
    /// <summary>
    /// Holds the success HRESULT that SampleGrabberCB compares GetPointer's result against and
    /// returns from its callbacks.
    /// </summary>
    internal static class WinSDK
    {
        internal const int S_OK = 0;
    }

    /// <summary>The device context of a window, released when this object is collected.</summary>
    internal class ManagedDC
    {
        /// <summary>
        /// Kept because ReleaseDC must be given the same window that GetDC was called with.
        /// </summary>
        private readonly IntPtr m_hwnd;
        /// <summary>
        /// Zero when GetDC failed; the finalizer then skips the release. Callers draw through this
        /// handle for as long as the object is alive.
        /// </summary>
        internal readonly IntPtr pointer;

        internal ManagedDC(IntPtr hwnd)
        {
            m_hwnd = hwnd;
            pointer = GetDC(hwnd);
        }

        /// <summary>
        /// There is no Dispose, so the context is freed on the finalizer thread at a time the
        /// collector chooses. The owner must keep a reference while pointer is in use.
        /// </summary>
        ~ManagedDC()
        {
            if (pointer != IntPtr.Zero) ReleaseDC(m_hwnd, pointer);
        }

        [DllImport("user32.dll")]
        private static extern IntPtr GetDC(IntPtr hWnd);
        [DllImport("user32.dll")]
        private static extern int ReleaseDC(IntPtr hWnd, IntPtr hDC);
    }

    /// <summary>A DirectShow filter created by class; none is registered here.</summary>
    public abstract class FilterClass
    {
        /// <summary>
        /// Every derived constructor runs this first, so creating any of the classes below always
        /// throws. Code that creates one must handle the COMException.
        /// </summary>
        protected FilterClass()
        {
            // unchecked is needed because the HRESULT's unsigned form exceeds int.MaxValue.
            throw new COMException("Class not registered", unchecked((int)0x80040154));
        }
    }
    /// <summary>
    /// These subclasses add no members; only their type names tell them apart.
    /// </summary>
    public class MicrosoftDTVDVDVideoDecoder : FilterClass { }
    public class MicrosoftDTVDVDAudioDecoder : FilterClass { }
    public class BroadcomVideoDecoder : FilterClass { }
    public class LAVVideoDecoder : FilterClass { }
    public class MJPEGDecompressor : FilterClass { }
    public class AVIDecompressor : FilterClass { }
    public class ColorSpaceConverter : FilterClass { }
    public class DumpFilter : FilterClass { }
    public class TSOutputFilter : FilterClass { }
    public class FileSource : FilterClass { }
    public class MP4DemuxFilter : FilterClass { }
    public class TSFileSourceFilter : FilterClass { }
    public class RTSPSourceFilter : FilterClass { }

    /// <summary>
    /// HWAccel_DXVA2CopyBack aliases HWAccel_DXVA2, so both are 3, and HWAccel_DXVA2Native follows
    /// at 4. Values run None 0, CUDA 1, QuickSync 2.
    /// </summary>
    public enum LAVHWAccel { HWAccel_None, HWAccel_CUDA, HWAccel_QuickSync, HWAccel_DXVA2, HWAccel_DXVA2CopyBack = HWAccel_DXVA2, HWAccel_DXVA2Native }

    public interface ILAVVideoSettings
    {
        int SetRuntimeConfig(bool bRuntimeConfig);
        int SetTrayIcon(bool bEnabled);
        int SetHWAccel(LAVHWAccel hwAccel);
    }

    /// <summary>
    /// Sequential layout gives 24 bytes: a 16-byte property-set GUID, then Id and Flags.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct KsProperty
    {
        public Guid Set;
        public int Id;
        public int Flags;
    }

    /// <summary>
    /// Property comes first, so this 32-byte struct begins with the same bytes as a plain
    /// KsProperty; Node and Reserved follow.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct KspNode
    {
        public KsProperty Property;
        public int Node;
        public int Reserved;
    }

    public interface IKsControl
    {
        /// <summary>
        /// PropertyLength and DataLength are byte sizes of the two buffers; BytesReturned receives
        /// how many bytes the driver wrote.
        /// </summary>
        int KsProperty(ref KspNode Property, int PropertyLength, IntPtr PropertyData, int DataLength, ref int BytesReturned);
    }

    /// <summary>
    /// Returning SafeFileHandle ties the device handle's lifetime to that object. SetLastError lets
    /// Marshal.GetLastWin32Error report why an open failed.
    /// </summary>
    internal static class WinUSBFile
    {
        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        internal static extern SafeFileHandle CreateFile(string lpFileName, uint dwDesiredAccess, uint dwShareMode, IntPtr lpSecurityAttributes,
                                                         uint dwCreationDisposition, uint dwFlagsAndAttributes, IntPtr hTemplateFile);
    }

    internal static class WinUSBNative
    {
        /// <summary>
        /// Order sets the values, Control 0 through Interrupt 3, which must match what
        /// WinUsb_QueryPipe writes into PipeType.
        /// </summary>
        internal enum USBD_PIPE_TYPE { UsbdPipeTypeControl, UsbdPipeTypeIsochronous, UsbdPipeTypeBulk, UsbdPipeTypeInterrupt }
        /// <summary>
        /// Numbering starts at 1, so RAW_IO ends at 7. The value is cast to uint for
        /// WinUsb_SetPipePolicy's PolicyType.
        /// </summary>
        internal enum POLICY_TYPE { SHORT_PACKET_TERMINATE = 1, AUTO_CLEAR_STALL, PIPE_TRANSFER_TIMEOUT, IGNORE_SHORT_PACKETS, ALLOW_PARTIAL_READS, AUTO_FLUSH, RAW_IO }
        /// <summary>
        /// Bit flags that combine with |; for example, DIGCF_PRESENT | DIGCF_DEVICEINTERFACE is 18.
        /// </summary>
        [Flags]
        internal enum DEVICE_FLAGS { DIGCF_DEFAULT = 1, DIGCF_PRESENT = 2, DIGCF_ALLCLASSES = 4, DIGCF_PROFILE = 8, DIGCF_DEVICEINTERFACE = 16 }

        /// <summary>
        /// Nine single bytes in descriptor order; WinUsb_QueryInterfaceSettings fills it through
        /// ref.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct USB_INTERFACE_DESCRIPTOR
        {
            internal byte bLength;
            internal byte bDescriptorType;
            internal byte bInterfaceNumber;
            internal byte bAlternateSetting;
            internal byte bNumEndpoints;
            internal byte bInterfaceClass;
            internal byte bInterfaceSubClass;
            internal byte bInterfaceProtocol;
            internal byte iInterface;
        }

        /// <summary>
        /// Sequential layout places PipeType at 0, PipeId at 4, MaximumPacketSize at 6 and Interval
        /// at 8, for 12 bytes in all.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct WINUSB_PIPE_INFORMATION
        {
            internal USBD_PIPE_TYPE PipeType;
            internal byte PipeId;
            internal ushort MaximumPacketSize;
            internal byte Interval;
        }

        /// <summary>
        /// CbSize must be set to Marshal.SizeOf of this struct before enumeration: 32 bytes in a
        /// 64-bit process and 28 in a 32-bit one, because of the IntPtr.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct DEVICE_INTERFACE_DATA
        {
            internal int CbSize;
            internal Guid InterfaceClassGuid;
            internal int Flags;
            internal IntPtr Reserved;
        }

        /// <summary>
        /// DevicePath declares only the first character of a variable-length string.
        /// SetupDiGetDeviceInterfaceDetail takes a raw IntPtr buffer, so this struct only describes
        /// where CbSize and the path start.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        internal struct DEVICE_INTERFACE_DETAIL_DATA
        {
            internal int CbSize;
            internal char DevicePath;
        }

        /// <summary>
        /// The interface handle comes back through ref; WinUsb_Free takes the raw IntPtr.
        /// </summary>
        [DllImport("winusb.dll", SetLastError = true)]
        internal static extern bool WinUsb_Initialize(SafeFileHandle DeviceHandle, ref WinUSBHandle InterfaceHandle);
        [DllImport("winusb.dll", SetLastError = true)]
        internal static extern bool WinUsb_Free(IntPtr InterfaceHandle);
        [DllImport("winusb.dll", SetLastError = true)]
        internal static extern bool WinUsb_QueryInterfaceSettings(WinUSBHandle InterfaceHandle, byte AlternateInterfaceNumber, ref USB_INTERFACE_DESCRIPTOR UsbAltInterfaceDescriptor);
        [DllImport("winusb.dll", SetLastError = true)]
        internal static extern bool WinUsb_QueryPipe(WinUSBHandle InterfaceHandle, byte AlternateInterfaceNumber, byte PipeIndex, ref WINUSB_PIPE_INFORMATION PipeInformation);
        [DllImport("winusb.dll", SetLastError = true)]
        internal static extern bool WinUsb_SetCurrentAlternateSetting(WinUSBHandle InterfaceHandle, byte SettingNumber);
        [DllImport("winusb.dll", SetLastError = true)]
        internal static extern bool WinUsb_SetPipePolicy(WinUSBHandle InterfaceHandle, byte PipeID, uint PolicyType, uint ValueLength, ref byte Value);
        /// <summary>
        /// Same entry point as above, bound with a four-byte value for policies such as
        /// PIPE_TRANSFER_TIMEOUT. The byte overload serves one-byte policies, and ValueLength must
        /// be 1 or 4 to match.
        /// </summary>
        [DllImport("winusb.dll", SetLastError = true, EntryPoint = "WinUsb_SetPipePolicy")]
        internal static extern bool WinUsb_SetPipePolicy(WinUSBHandle InterfaceHandle, byte PipeID, uint PolicyType, uint ValueLength, ref uint Value);
        /// <summary>
        /// Passing IntPtr.Zero as Overlapped makes the call synchronous; LengthTransferred reports
        /// the bytes actually moved.
        /// </summary>
        [DllImport("winusb.dll", SetLastError = true)]
        internal static extern bool WinUsb_ReadPipe(WinUSBHandle InterfaceHandle, byte PipeID, byte[] Buffer, uint BufferLength, ref uint LengthTransferred, IntPtr Overlapped);
        [DllImport("winusb.dll", SetLastError = true)]
        internal static extern bool WinUsb_WritePipe(WinUSBHandle InterfaceHandle, byte PipeID, byte[] Buffer, uint BufferLength, ref uint LengthTransferred, IntPtr Overlapped);

        /// <summary>
        /// On failure this returns INVALID_HANDLE_VALUE (-1), not zero. A valid set must be freed
        /// with SetupDiDestroyDeviceInfoList.
        /// </summary>
        [DllImport("setupapi.dll", CharSet = CharSet.Auto, SetLastError = true)]
        internal static extern IntPtr SetupDiGetClassDevs(ref Guid ClassGuid, string Enumerator, IntPtr hwndParent, DEVICE_FLAGS Flags);
        /// <summary>
        /// Enumerate by raising MemberIndex from 0 until the call returns false with
        /// ERROR_NO_MORE_ITEMS.
        /// </summary>
        [DllImport("setupapi.dll", SetLastError = true)]
        internal static extern bool SetupDiEnumDeviceInterfaces(IntPtr DeviceInfoSet, IntPtr DeviceInfoData, ref Guid InterfaceClassGuid, int MemberIndex, ref DEVICE_INTERFACE_DATA DeviceInterfaceData);
        /// <summary>
        /// Usually called twice: first with a zero buffer to learn RequiredSize, then with a buffer
        /// of that size whose CbSize is set.
        /// </summary>
        [DllImport("setupapi.dll", CharSet = CharSet.Auto, SetLastError = true)]
        internal static extern bool SetupDiGetDeviceInterfaceDetail(IntPtr DeviceInfoSet, ref DEVICE_INTERFACE_DATA DeviceInterfaceData, IntPtr DeviceInterfaceDetailData,
                                                                    int DeviceInterfaceDetailDataSize, ref int RequiredSize, IntPtr DeviceInfoData);
        [DllImport("setupapi.dll", SetLastError = true)]
        internal static extern bool SetupDiDestroyDeviceInfoList(IntPtr DeviceInfoSet);
    }
}
