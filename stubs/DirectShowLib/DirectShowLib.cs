// Stand-in for the Windows DirectShow wrapper DirectShowLib (not served on the package feed).
// Plain types in the shapes RenvoLor calls, nothing else. No filter or capture device is ever
// found: the device lists are empty, and creating a filter graph or a filter fails as Windows does
// when the class is not registered (COMException 0x80040154).
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace DirectShowLib
{
    public enum PinDirection { Input, Output }
    public enum FilterState { Stopped, Paused, Running }
    public enum EventCode { Complete = 0x01, ErrorAbort = 0x03, DeviceLost = 0x1F }
    public enum VMRMode { Windowed = 1, Windowless = 2, Renderless = 4 }
    public enum VMRMode9 { Windowed = 1, Windowless = 2, Renderless = 4 }
    public enum VMRAspectRatio { None, Letterbox }
    public enum VMRAspectRatio9 { None, Letterbox }
    public enum MFVideoARMode { None = 0, PreservePicture = 1 }
    [Flags]
    public enum AMSeekingSeekingFlags { NoPositioning = 0, AbsolutePositioning = 1, SeekToKeyFrame = 4 }
    public enum VideoProcAmpProperty { Brightness, Contrast, Hue, Saturation }
    [Flags]
    public enum VideoProcAmpFlags { None = 0, Auto = 1, Manual = 2 }
    public enum MediaSampleContent { TransportPacket, ElementaryStream, Mpeg2PSI, TransportPayload }

    public interface IReferenceClock { }
    public interface IMediaFilter { int SetSyncSource(IReferenceClock pClock); }
    public interface IBaseFilter : IMediaFilter { int FindPin(string Id, out IPin ppPin); }
    public interface IPin
    {
        int EnumMediaTypes(out IEnumMediaTypes ppEnum);
        int ConnectionMediaType(AMMediaType pmt);
    }
    public interface IEnumMediaTypes { int Next(int cMediaTypes, AMMediaType[] ppMediaTypes, IntPtr pcFetched); }
    public interface IGraphBuilder
    {
        int AddFilter(IBaseFilter pFilter, string pName);
        int RemoveFilter(IBaseFilter pFilter);
        int Connect(IPin ppinOut, IPin ppinIn);
        int ConnectDirect(IPin ppinOut, IPin ppinIn, AMMediaType pmt);
        int Render(IPin ppinOut);
    }
    public interface IMediaControl
    {
        int Run();
        int Pause();
        int Stop();
        int GetState(int msTimeout, out FilterState pfs);
    }
    public interface IMediaSeeking
    {
        int GetDuration(out long pDuration);
        int GetCurrentPosition(out long pCurrent);
        int SetPositions(DsLong pCurrent, AMSeekingSeekingFlags dwCurrentFlags, DsLong pStop, AMSeekingSeekingFlags dwStopFlags);
    }
    public interface IBasicAudio
    {
        int get_Volume(out int plVolume);
        int put_Volume(int lVolume);
    }
    public interface IMediaEventEx
    {
        int GetEvent(out EventCode lEventCode, out IntPtr lParam1, out IntPtr lParam2, int msTimeout);
        int FreeEventParams(EventCode lEvCode, IntPtr lParam1, IntPtr lParam2);
        int SetNotifyWindow(IntPtr hwnd, int lMsg, IntPtr lInstanceData);
    }
    public interface IFileSourceFilter { int Load(string pszFileName, AMMediaType pmt); }
    public interface IFileSinkFilter { int SetFileName(string pszFileName, AMMediaType pmt); }
    public interface ISampleGrabberCB
    {
        int SampleCB(double SampleTime, IntPtr pSample);
        int BufferCB(double SampleTime, IntPtr pBuffer, int BufferLen);
    }
    public interface ISampleGrabber { int SetCallback(ISampleGrabberCB pCallback, int WhichMethodToCallback); }
    public interface IMediaSample
    {
        int GetPointer(out IntPtr ppBuffer);
        int GetActualDataLength();
    }
    public interface IVMRFilterConfig
    {
        int SetRenderingMode(VMRMode Mode);
        int SetNumberOfStreams(int dwMaxStreams);
    }
    public interface IVMRFilterConfig9
    {
        int SetRenderingMode(VMRMode9 Mode);
        int SetNumberOfStreams(int dwMaxStreams);
    }
    public interface IVMRWindowlessControl
    {
        int SetAspectRatioMode(VMRAspectRatio AspectRatioMode);
        int SetVideoClippingWindow(IntPtr hwnd);
        int RepaintVideo(IntPtr hwnd, IntPtr hdc);
        int SetVideoPosition(DsRect lpSRCRect, DsRect lpDSTRect);
        int GetCurrentImage(out IntPtr lpDib);
    }
    public interface IVMRWindowlessControl9
    {
        int SetAspectRatioMode(VMRAspectRatio9 AspectRatioMode);
        int SetVideoClippingWindow(IntPtr hwnd);
        int RepaintVideo(IntPtr hwnd, IntPtr hdc);
        int SetVideoPosition(DsRect lpSRCRect, DsRect lpDSTRect);
        int GetCurrentImage(out IntPtr lpDib);
    }
    public interface IMFGetService { int GetService(ref Guid guidService, ref Guid riid, out object ppvObject); }
    public interface IMFVideoDisplayControl
    {
        int SetAspectRatioMode(MFVideoARMode dwAspectRatioMode);
        int SetVideoWindow(IntPtr hwndVideo);
        int RepaintVideo();
        int SetVideoPosition(MFVideoNormalizedRect pnrcSource, DsRect prcDest);
        int GetVideoPosition(MFVideoNormalizedRect pnrcSource, DsRect prcDest);
        int GetCurrentImage(BitmapInfoHeader pBih, out IntPtr pDib, out int pcbDib, out long pTimeStamp);
    }
    public interface IQualProp { int get_AvgFrameRate(out int piAvgFrameRate); }
    public interface IAMAnalogVideoDecoder { int put_TVFormat(int lAnalogVideoStandard); }
    public interface IAMVideoProcAmp
    {
        int Set(VideoProcAmpProperty Property, int lValue, VideoProcAmpFlags Flags);
        int Get(VideoProcAmpProperty Property, out int lValue, out VideoProcAmpFlags Flags);
    }
    public interface IKsTopologyInfo
    {
        int get_NumNodes(out int pdwNumNodes);
        int get_NodeType(int dwNodeIndex, out Guid pNodeType);
        int CreateNodeInstance(int dwNodeId, Guid iid, out object ppvObject);
    }
    public interface ISelector
    {
        int get_NumSources(out int pdwNumSources);
        int get_SourceNodeId(out int pdwPinId);
        int put_SourceNodeId(int dwPinId);
    }
    public interface IMpeg2Demultiplexer { int CreateOutputPin(AMMediaType pMediaType, string pszPinName, out IPin ppIPin); }
    public interface IMPEG2PIDMap { int MapPID(int culPID, int[] pulPID, MediaSampleContent MediaSampleContent); }

    /// <summary>A DirectShow class that is not registered here: creating it fails.</summary>
    public abstract class DsClass
    {
        protected DsClass()
        {
            // In DirectShowLib these classes are COM imports that create the registered filter
            // object; in this stub every class derived from DsClass, FilterGraph included, throws
            // this COMException from the base constructor, so each `new FilterGraph()` or `new
            // SampleGrabber()` takes the caller's class-not-registered path.
            throw new COMException("Class not registered", unchecked((int)0x80040154));
        }
    }
    public class FilterGraph : DsClass { }
    public class SampleGrabber : DsClass { }
    public class VideoMixingRenderer : DsClass { }
    public class VideoMixingRenderer9 : DsClass { }
    public class EnhancedVideoRenderer : DsClass { }
    public class InfTee : DsClass { }
    public class NullRenderer : DsClass { }
    public class MPEG2Demultiplexer : DsClass { }
    public class ACMWrapper : DsClass { }

    [StructLayout(LayoutKind.Sequential)]
    public class AMMediaType
    {
        public Guid majorType;
        public Guid subType;
        [MarshalAs(UnmanagedType.Bool)] public bool fixedSizeSamples;
        [MarshalAs(UnmanagedType.Bool)] public bool temporalCompression;
        public int sampleSize;
        public Guid formatType;
        public IntPtr unkPtr;
        public int formatSize;
        public IntPtr formatPtr;
    }

    [StructLayout(LayoutKind.Sequential, Pack = 2)]
    public class BitmapInfoHeader
    {
        public int Size;
        public int Width;
        public int Height;
        public short Planes;
        public short BitCount;
        public int Compression;
        public int ImageSize;
        public int XPelsPerMeter;
        public int YPelsPerMeter;
        public int ClrUsed;
        public int ClrImportant;
    }

    [StructLayout(LayoutKind.Sequential)]
    public class VideoInfoHeader
    {
        public DsRect SrcRect = new DsRect();
        public DsRect TargetRect = new DsRect();
        public int BitRate;
        public int BitErrorRate;
        public long AvgTimePerFrame;
        public BitmapInfoHeader BmiHeader = new BitmapInfoHeader();
    }

    [StructLayout(LayoutKind.Sequential, Pack = 2)]
    public class WaveFormatEx
    {
        public short wFormatTag;
        public short nChannels;
        public int nSamplesPerSec;
        public int nAvgBytesPerSec;
        public short nBlockAlign;
        public short wBitsPerSample;
        public short cbSize;
    }

    [StructLayout(LayoutKind.Sequential)]
    public class DsRect
    {
        public int left;
        public int top;
        public int right;
        public int bottom;

        public static implicit operator DsRect(System.Drawing.Rectangle r)
        {
            return new DsRect { left = r.Left, top = r.Top, right = r.Right, bottom = r.Bottom };
        }
    }

    [StructLayout(LayoutKind.Sequential)]
    public class MFVideoNormalizedRect
    {
        public float left;
        public float top;
        public float right;
        public float bottom;
    }

    [StructLayout(LayoutKind.Sequential)]
    public class DsLong
    {
        private long Value;
        public DsLong(long value) { Value = value; }
    }

    /// <summary>A device of a filter category; none is ever found here.</summary>
    public class DsDevice : IDisposable
    {
        public string Name { get; private set; }
        public string DevicePath { get; private set; }
        public IMoniker Mon { get; private set; }

        public static DsDevice[] GetDevicesOfCat(Guid FilterCategory)
        {
            // DirectShowLib enumerates the devices installed in the given category; this stub
            // ignores the category GUID and gives an empty array every time, so any loop over
            // devices does nothing.
            return new DsDevice[0];
        }

        public void Dispose()
        {
            // DirectShowLib's Dispose releases the device moniker COM object; this stub only
            // clears the property, which it never set.
            Mon = null;
        }
    }

    public static class DsFindPin
    {
        /// <summary>
        /// DirectShowLib looks through the filter's pins by direction, index or name; all three
        /// methods in this stub ignore their arguments and return null.
        /// </summary>
        public static IPin ByDirection(IBaseFilter vSource, PinDirection vDir, int iIndex) { return null; }
        public static IPin ByName(IBaseFilter vSource, string vPinName) { return null; }
        public static IPin ByExactName(IBaseFilter vSource, string vPinName) { return null; }
    }

    public static class DsUtils
    {
        /// <summary>Frees the format block (CoTaskMem) of a media type.</summary>
        public static void FreeAMMediaType(AMMediaType mediaType)
        {
            if (mediaType == null) return;
            if (mediaType.formatSize != 0 && mediaType.formatPtr != IntPtr.Zero)
                Marshal.FreeCoTaskMem(mediaType.formatPtr);
            mediaType.formatSize = 0;
            mediaType.formatPtr = IntPtr.Zero;
            if (mediaType.unkPtr != IntPtr.Zero)
            {
                Marshal.Release(mediaType.unkPtr);
                mediaType.unkPtr = IntPtr.Zero;
            }
        }
    }

    public static class FilterCategory
    {
        public static readonly Guid VideoInputDevice = new Guid("860BB310-5D01-11D0-BD3B-00A0C911CE86");
        public static readonly Guid AMKSAudio = new Guid("6994AD04-93EF-11D0-A3CC-00A0C9223196");
        public static readonly Guid AudioRendererCategory = new Guid("E0F158E1-CB04-11D0-BD4E-00A0C911CE86");
        public static readonly Guid AMKSCrossbar = new Guid("A799A801-A46D-11D0-A18C-00A02401DCD4");
        public static readonly Guid AMKSCapture = new Guid("65E8773D-8F56-11D0-A3B9-00A0C9223196");
    }

    public static class MediaType
    {
        public static readonly Guid Video = new Guid("73646976-0000-0010-8000-00AA00389B71");
    }

    public static class MediaSubType
    {
        public static readonly Guid MJPG = new Guid("47504A4D-0000-0010-8000-00AA00389B71");
        public static readonly Guid UYVY = new Guid("59565955-0000-0010-8000-00AA00389B71");

        public static class Video
        {
            public static readonly Guid H264 = new Guid("34363248-0000-0010-8000-00AA00389B71");
        }
    }

    public static class FormatType
    {
        public static readonly Guid VideoInfo = new Guid("05589F80-C356-11CE-BF01-00AA0055595A");
        public static readonly Guid WaveEx = new Guid("05589F81-C356-11CE-BF01-00AA0055595A");
    }
}
