/*
 * Plays a local MP4-family or MPEG transport stream file through a DirectShow filter graph and
 * draws the video into a caller-supplied window. StartPreview picks the container from the file
 * extension and calls BuildDecodeGraph. BuildDecodeGraph creates the graph, loads the source, adds
 * a decoder chosen by m_accel and a renderer chosen by m_preview, connects the pins and adds an
 * audio path. The renderer control interfaces it caches are what RepaintPreview, ResizePreview and
 * TakeSnapshot switch on, so the renderer type must stay fixed while a graph exists. Resume runs
 * the graph and sets the running flag that most calls check, and StopStream removes and releases
 * every filter.
 */
using DirectShowLib;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;

namespace RenvoLor
{
    public class Playback
    {
        /// <summary>
        /// Service identifier passed to IMFGetService.GetService on the EVR in AddVideoRenderer to
        /// obtain its IMFVideoDisplayControl.
        /// </summary>
        private static readonly Guid MrVideoRenderService = new Guid(0x1092A86Cu, 0xAB1A, 0x459A, 0xA3,
                      0x36, 0x83, 0x1F, 0xBC, 0x4D, 0x11, 0xFF);

        /// <summary>
        /// MP4 builds a file source feeding a separate demuxer; MPEGTS uses one source filter whose
        /// own pins carry video and audio.
        /// </summary>
        public enum Container
        {
            MP4,
            MPEGTS,
        };
        /// <summary>
        /// Besides picking the filter, this decides which cached control interfaces get set and
        /// which one each preview method calls.
        /// </summary>
        public enum Renderer
        {
            Vmr7,
            Vmr9,
            Evr,
        }
        /// <summary>
        /// Microsoft and Broadcom get their own filters; every other value gets LAV Video with a
        /// matching hardware acceleration mode.
        /// </summary>
        public enum Decoder
        {
            Microsoft,
            DXVA2Native,
            DXVA2Copyback,
            IntelQuickSync,
            Broadcom,
            NoAcceleration,
        }

        bool disposedValue;
        /// <summary>
        /// Kept between calls, so RepaintPreview with no argument reuses the last window given.
        /// </summary>
        IntPtr m_handle;
        Decoder m_accel;
        /// <summary>
        /// Defaults to EVR and can only change through SetRendererType while not running.
        /// </summary>
        Renderer m_preview = Renderer.Evr;
        string m_file;
        /// <summary>
        /// Set true only by Resume and false by StopStream; most public calls return -2 while it is
        /// false.
        /// </summary>
        bool m_running;

        /// <summary>
        /// m_media, m_seek and m_audio are this same graph object cast to other interfaces.
        /// </summary>
        IGraphBuilder m_graph;
        IBaseFilter m_capture;
        IBaseFilter m_demux;
        IBaseFilter m_aDecoder;
        IBaseFilter m_vDecoder;
        IBaseFilter m_vRenderer;
        IFileSourceFilter m_source;
        IMediaControl m_media;
        IMediaSeeking m_seek;
        IBasicAudio m_audio;
        /// <summary>
        /// Only the pair for the selected renderer is set; the others stay null.
        /// </summary>
        IVMRFilterConfig m_vV7Filt;
        IVMRWindowlessControl m_vV7Ctrl;
        IVMRFilterConfig9 m_vV9Filt;
        IVMRWindowlessControl9 m_vV9Ctrl;
        IMFGetService m_vMfSvc;
        IMFVideoDisplayControl m_vMfCtrl;
        /// <summary>
        /// Cast from the renderer for every renderer type; GetPreviewFramerate reads it.
        /// </summary>
        IQualProp m_vQualProp;

        public Playback()
        {
        }

        /// <summary>
        /// Only records that disposal happened; filters and the graph are released by StopStream.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~Playback()
        {
            Dispose(false);
        }
        /// <summary>
        /// Needs m_graph to exist, so BuildDecodeGraph calls it after creating the graph. For LAV,
        /// a setting maps to an acceleration mode: DXVA2Copyback becomes HWAccel_DXVA2, and
        /// NoAcceleration or any unlisted value becomes HWAccel_None.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        void AddVideoDecoder()
        {
            if (m_accel == Decoder.Microsoft)
            {
                m_vDecoder = (IBaseFilter)new MicrosoftDTVDVDVideoDecoder();
            }
            else if (m_accel == Decoder.Broadcom)
            {
                m_vDecoder = (IBaseFilter)new BroadcomVideoDecoder();
            }
            else
            {
                m_vDecoder = (IBaseFilter)new LAVVideoDecoder();

                var control = (ILAVVideoSettings)m_vDecoder;
                control.SetRuntimeConfig(true);
                control.SetTrayIcon(false);

                LAVHWAccel type;
                switch (m_accel)
                {
                    case Decoder.DXVA2Native: type = LAVHWAccel.HWAccel_DXVA2Native; break;
                    case Decoder.DXVA2Copyback: type = LAVHWAccel.HWAccel_DXVA2; break;
                    case Decoder.IntelQuickSync: type = LAVHWAccel.HWAccel_QuickSync; break;
                    case Decoder.NoAcceleration: type = LAVHWAccel.HWAccel_None; break;
                    default: type = LAVHWAccel.HWAccel_None; break;
                }
                control.SetHWAccel(type);
            }
            m_graph.AddFilter(m_vDecoder, "Video Decoder");
        }

        /// <summary>
        /// Creates the renderer for m_preview, caches its control interfaces and adds it to the
        /// graph. VMR-7 and VMR-9 are set to windowless mode with one stream and letterboxing.
        /// EVR's display control is fetched through GetService and set to preserve the picture
        /// aspect.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        void AddVideoRenderer()
        {
            switch (m_preview)
            {
                case Renderer.Vmr7:
                    m_vRenderer = (IBaseFilter)new VideoMixingRenderer();

                    m_vV7Filt = (IVMRFilterConfig)m_vRenderer;
                    // Set here, before BuildDecodeGraph connects any pin to the renderer.
                    m_vV7Filt.SetRenderingMode(VMRMode.Windowless);
                    m_vV7Filt.SetNumberOfStreams(1);

                    m_vV7Ctrl = (IVMRWindowlessControl)m_vRenderer;
                    m_vV7Ctrl.SetAspectRatioMode(VMRAspectRatio.Letterbox);
                    break;
                case Renderer.Vmr9:
                    m_vRenderer = (IBaseFilter)new VideoMixingRenderer9();

                    m_vV9Filt = (IVMRFilterConfig9)m_vRenderer;
                    m_vV9Filt.SetRenderingMode(VMRMode9.Windowless);
                    m_vV9Filt.SetNumberOfStreams(1);

                    m_vV9Ctrl = (IVMRWindowlessControl9)m_vRenderer;
                    m_vV9Ctrl.SetAspectRatioMode(VMRAspectRatio9.Letterbox);
                    break;
                case Renderer.Evr:
                    m_vRenderer = (IBaseFilter)new EnhancedVideoRenderer();

                    m_vMfSvc = (IMFGetService)m_vRenderer;
                    var serviceGuid = MrVideoRenderService;
                    var interfaceGuid = typeof(IMFVideoDisplayControl).GUID;
                    m_vMfSvc.GetService(ref serviceGuid, ref interfaceGuid, out var obj);
                    m_vMfCtrl = (IMFVideoDisplayControl)obj;
                    m_vMfCtrl.SetAspectRatioMode(MFVideoARMode.PreservePicture);
                    break;
            }
            m_vQualProp = (IQualProp)m_vRenderer;

            m_graph.AddFilter(m_vRenderer, "Video Renderer");
        }

        /// <summary>
        /// Returns S_OK or the failing HRESULT from the source Load; Connect and Render results do
        /// not change it. The graph is built but not run; Resume starts it.
        /// </summary>
        public int BuildDecodeGraph(Container container)
        {
            int hResult = WinSDK.S_OK;
            // Every call replaces all graph and filter fields; StopStream releases them.
            m_graph = (IGraphBuilder)new FilterGraph();
            m_media = (IMediaControl)m_graph;
            m_seek = (IMediaSeeking)m_graph;
            m_audio = (IBasicAudio)m_graph;

            switch (container)
            {
                case Container.MP4:
                    m_capture = (IBaseFilter)new FileSource();
                    m_demux = (IBaseFilter)new MP4DemuxFilter();
                    m_source = (IFileSourceFilter)m_capture;
                    // Load comes before AddFilter, so an unloadable file returns early with
                    // m_graph created but holding no filters.
                    hResult = m_source.Load(m_file, null);
                    if (hResult != WinSDK.S_OK) return hResult;

                    m_graph.AddFilter(m_capture, "Capture");
                    m_graph.AddFilter(m_demux, "Demux");
                    break;
                case Container.MPEGTS:
                    m_capture = (IBaseFilter)new TSFileSourceFilter();
                    m_source = (IFileSourceFilter)m_capture;
                    hResult = m_source.Load(m_file, null);
                    if (hResult != WinSDK.S_OK) return hResult;

                    m_graph.AddFilter(m_capture, "Capture");
                    break;
            }

            AddVideoDecoder();

            AddVideoRenderer();

            // Only MP4 has a separate demuxer to wire up; for MPEGTS the source filter itself
            // exposes the stream pins.
            if (container != Container.MPEGTS)
            {
                var cPin = DsFindPin.ByDirection(m_capture, PinDirection.Output, 0);
                var dPin = DsFindPin.ByDirection(m_demux, PinDirection.Input, 0);
                m_graph.Connect(cPin, dPin);
            }

            // From here on, demux is whichever filter carries the Video and Audio pins.
            var demux = (container != Container.MPEGTS ? m_demux : m_capture);

            var dVideoPin = DsFindPin.ByName(demux, "Video");
            var vInPin = DsFindPin.ByDirection(m_vDecoder, PinDirection.Input, 0);
            m_graph.Connect(dVideoPin, vInPin);

            var vOutPin = DsFindPin.ByDirection(m_vDecoder, PinDirection.Output, 0);
            // The renderer input pin has a fixed name that differs between EVR and VMR; both VMR
            // versions share one.
            var renPin = DsFindPin.ByExactName(m_vRenderer, m_preview == Renderer.Evr ? "EVR Input0" : "VMR Input0");
            m_graph.Connect(vOutPin, renPin);

            var dAudioPin = DsFindPin.ByName(demux, "Audio");
            // With no Audio pin the graph stays video-only and the Load result is returned.
            if (dAudioPin == null) return hResult;

            // Walks the pin's media types one at a time and stops at the first with a WaveFormatEx
            // block, so only that type decides the audio decoder.
            dAudioPin.EnumMediaTypes(out var mediaEnum);

            try
            {
                bool foundMediaType = false;
                AMMediaType[] mediaTypes = new AMMediaType[1];
                while (mediaEnum.Next(1, mediaTypes, IntPtr.Zero) == WinSDK.S_OK)
                {
                    if (mediaTypes[0].formatType == FormatType.WaveEx)
                    {
                        WaveFormatEx waveFormat = (WaveFormatEx)Marshal.PtrToStructure(mediaTypes[0].formatPtr, typeof(WaveFormatEx));

                        // Listed tags pick one of two decoders; any other tag leaves m_aDecoder
                        // null, which sends the pin to Render below.
                        switch (waveFormat.wFormatTag)
                        {
                            case 6:
                            case 7:
                                m_graph.AddFilter(m_aDecoder = (IBaseFilter)new ACMWrapper(), "Audio Decoder");
                                break;
                            case 80:
                            case 85:
                            case 255:
                            case 0x1600:
                            case 0x1610:
                                m_graph.AddFilter(m_aDecoder = (IBaseFilter)new MicrosoftDTVDVDAudioDecoder(), "Audio Decoder");
                                break;
                        }

                        foundMediaType = true;
                    }
                    // Freed on every pass, before Next reuses the same array slot.
                    DsUtils.FreeAMMediaType(mediaTypes[0]);

                    if (foundMediaType) break;
                }
            }
            finally
            {
                // In finally so the enumerator is released even if marshalling or AddFilter
                // throws.
                Marshal.ReleaseComObject(mediaEnum); mediaEnum = null;
            }

            // With a chosen decoder the pin is connected to it and its output rendered; otherwise
            // Render on the demux pin lets the graph build the audio chain itself.
            if (m_aDecoder != null)
            {
                var aInPin = DsFindPin.ByDirection(m_aDecoder, PinDirection.Input, 0);
                m_graph.Connect(dAudioPin, aInPin);

                var aOutPin = DsFindPin.ByDirection(m_aDecoder, PinDirection.Output, 0);
                m_graph.Render(aOutPin);
            }
            else m_graph.Render(dAudioPin);

            return hResult;
        }

        /// <summary>
        /// A non-zero handle replaces the stored window; the default reuses the last one. Returns
        /// -2 when not running, otherwise the HRESULT of binding the window, not of the repaint.
        /// </summary>
        public int RepaintPreview(IntPtr handle = default)
        {
            if (handle != IntPtr.Zero) m_handle = handle;
            if (!m_running) return -2;

            int hResult = -1;
            switch (m_preview)
            {
                case Renderer.Vmr7:
                    hResult = m_vV7Ctrl.SetVideoClippingWindow(m_handle);
                    m_vV7Ctrl.RepaintVideo(m_handle, new ManagedDC(m_handle).pointer);
                    break;
                case Renderer.Vmr9:
                    hResult = m_vV9Ctrl.SetVideoClippingWindow(m_handle);
                    m_vV9Ctrl.RepaintVideo(m_handle, new ManagedDC(m_handle).pointer);
                    break;
                case Renderer.Evr:
                    hResult = m_vMfCtrl.SetVideoWindow(m_handle);
                    m_vMfCtrl.RepaintVideo();
                    break;
            }
            return hResult;
        }

        /// <summary>
        /// Only the destination rectangle in the window is passed; the source argument is null.
        /// Returns -2 when not running, -1 for an unknown renderer.
        /// </summary>
        public int ResizePreview(DsRect rect)
        {
            if(!m_running) return -2;
            switch (m_preview)
            {
                case Renderer.Vmr7:
                    return m_vV7Ctrl.SetVideoPosition(null, rect);
                case Renderer.Vmr9:
                    return m_vV9Ctrl.SetVideoPosition(null, rect);
                case Renderer.Evr:
                    return m_vMfCtrl.SetVideoPosition(null, rect);
                default:
                    return -1;
            }
        }

        /// <summary>
        /// Copies the current frame into data and sets size to its byte count; data must already be
        /// at least that large or Marshal.Copy throws. There is no running check here.
        /// </summary>
        public int TakeSnapshot(ref byte[] data, ref int size)
        {
            int hResult = WinSDK.S_OK;
            var header = new BitmapInfoHeader();
            header.Size = Marshal.SizeOf(typeof(BitmapInfoHeader));
            IntPtr dib = IntPtr.Zero;

            switch (m_preview)
            {
                case Renderer.Vmr7:
                    hResult = m_vV7Ctrl.GetCurrentImage(out dib);
                    if (hResult < 0) return hResult;

                    Marshal.PtrToStructure(dib, header);
                    // Pixels follow the header in the DIB, hence the header.Size offset below;
                    // e.g. 640×480 at 32 bits gives 640*480*(32/8) = 1,228,800 bytes.
                    size = header.Width * header.Height * (header.BitCount / 8);
                    Marshal.Copy(new IntPtr(dib.ToInt64() + header.Size), data, 0, size);
                    break;
                case Renderer.Vmr9:
                    hResult = m_vV9Ctrl.GetCurrentImage(out dib);
                    if (hResult < 0) return hResult;

                    Marshal.PtrToStructure(dib, header);
                    size = header.Width * header.Height * (header.BitCount / 8);
                    Marshal.Copy(new IntPtr(dib.ToInt64() + header.Size), data, 0, size);
                    break;
                case Renderer.Evr:
                    // Saves the current positions, sets an all-zero source rect for the capture,
                    // then restores them before checking the result, so the view is restored even
                    // when GetCurrentImage fails.
                    var dest = new MFVideoNormalizedRect();
                    var src = new DsRect();
                    m_vMfCtrl.GetVideoPosition(dest, src);

                    var dummy = src;
                    dummy.left = 0;
                    dummy.top = 0;
                    dummy.right = 0;
                    dummy.bottom = 0;
                    m_vMfCtrl.SetVideoPosition(dest, dummy);

                    hResult = m_vMfCtrl.GetCurrentImage(header, out dib, out var imageSize, out _);

                    m_vMfCtrl.SetVideoPosition(dest, src);
                    if (hResult < 0) return hResult;

                    Marshal.Copy(dib, data, 0, imageSize);
                    size = imageSize;
                    break;
            }
            // The GetCurrentImage buffer is freed with CoTaskMem after the copy, for each renderer
            // type.
            Marshal.FreeCoTaskMem(dib);
            return hResult;
        }

        public int GetStatus(ref bool value)
        {
            value = m_running;
            return 0;
        }

        /// <summary>
        /// value becomes true only when get_Volume reads exactly 0, which SetAudioVolume produces
        /// for dBVal 0; with no graph it is false. Always returns 0.
        /// </summary>
        public int GetAudioStatus(ref bool value)
        {
            if (m_audio != null)
            {
                m_audio.get_Volume(out var curVolume);
                if (curVolume == 0) value = true;
                else value = false;
                return 0;
            }
            value = false;
            return 0;
        }

        /// <summary>
        /// Returns -3 if running, -1 for an unknown extension, else BuildDecodeGraph's result.
        /// EndsWith here is case-sensitive, so ".MP4" gives -1. Neither runs the graph nor sets
        /// m_running; Resume does both.
        /// </summary>
        public int StartPreview(string file)
        {
            if (m_running) return -3;

            m_file = file;
            if (m_file.EndsWith(".mp4") || m_file.EndsWith(".mov") || m_file.EndsWith(".m4v"))
                return BuildDecodeGraph(Container.MP4);
            else if (m_file.EndsWith(".ts") || m_file.EndsWith(".mts") || m_file.EndsWith(".m2ts"))
                return BuildDecodeGraph(Container.MPEGTS);
            return -1;
        }

        public int Pause()
        {
            if (!m_running) return -2;
            // Waits up to 3000 ms for the state and pauses only when the graph reports Running;
            // otherwise -1.
            if (m_media.GetState(3000, out var filterState) != WinSDK.S_OK || filterState != FilterState.Running) return -1;
            return m_media.Pause();
        }

        /// <summary>
        /// Needs only a built graph; m_running is set before Run, so it is true even if Run fails.
        /// </summary>
        public int Resume()
        {
            if (m_media == null) return -1;
            m_running = true;
            return m_media.Run();
        }

        /// <summary>
        /// Stops the graph, unloads the source, then removes and releases each filter before the
        /// graph itself. Each step checks for null, so it also works when nothing was built.
        /// </summary>
        public int StopStream()
        {
            m_running = false;
            m_media?.Stop();

            m_source?.Load("", null);

            m_graph?.RemoveFilter(m_capture);
            if (m_capture != null) Marshal.ReleaseComObject(m_capture);
            m_capture = null;
            m_source = null;

            m_graph?.RemoveFilter(m_demux);
            if (m_demux != null) Marshal.ReleaseComObject(m_demux);
            m_demux = null;

            m_graph?.RemoveFilter(m_vDecoder);
            if (m_vDecoder != null) Marshal.ReleaseComObject(m_vDecoder);
            m_vDecoder = null;

            m_graph?.RemoveFilter(m_aDecoder);
            if (m_aDecoder != null) Marshal.ReleaseComObject(m_aDecoder);
            m_aDecoder = null;

            // Obtained through GetService rather than a cast of the renderer, so it is released
            // separately, before the renderer.
            if (m_vMfCtrl != null) Marshal.ReleaseComObject(m_vMfCtrl);
            m_vMfCtrl = null;

            m_graph?.RemoveFilter(m_vRenderer);
            if (m_vRenderer != null) Marshal.ReleaseComObject(m_vRenderer);
            m_vRenderer = null;
            // These were casts of m_vRenderer, so they are only cleared, not released again.
            m_vV7Ctrl = null;
            m_vV7Filt = null;
            m_vV9Ctrl = null;
            m_vV9Filt = null;
            m_vMfSvc = null;
            m_vQualProp = null;

            if (m_graph != null) Marshal.ReleaseComObject(m_graph);
            m_graph = null;
            // Casts of m_graph, released with it above.
            m_media = null;
            m_seek = null;
            m_audio = null;
            return 0;
        }

        public void GetDecoderType(out Decoder value) => value = m_accel;
        /// <summary>
        /// Ignored while running; takes effect at the next BuildDecodeGraph.
        /// </summary>
        public void SetDecoderType(Decoder value)
        {
            if (m_running) return;
            m_accel = value;
        }

        /// <summary>
        /// 0 when no graph exists; otherwise the duration in the seeking time format, which this
        /// class never changes.
        /// </summary>
        public void GetLength(out long value)
        {
            value = 0;
            if (m_seek == null) return;
            m_seek.GetDuration(out value);
        }

        public void GetPosition(out long value)
        {
            value = 0;
            // Stays 0 unless running and a graph exists.
            if (!m_running || m_seek == null) return;
            m_seek.GetCurrentPosition(out value);
        }

        public int SetPosition(long value)
        {
            if (!m_running) return -2;
            if (m_seek == null) return -1;
            // Moves the start to an absolute position snapped to a key frame and leaves the stop
            // position unchanged.
            return m_seek.SetPositions(new DsLong(value), AMSeekingSeekingFlags.AbsolutePositioning | AMSeekingSeekingFlags.SeekToKeyFrame, null, AMSeekingSeekingFlags.NoPositioning);
        }

        public float GetPreviewFramerate(ref float value)
        {
            if (!m_running) return -2;
            if (m_vQualProp != null)
            {
                int hResult = m_vQualProp.get_AvgFrameRate(out var rate);
                // The renderer reports frames per second times 100, so 2997 becomes 29.97.
                value = rate / 100.0f;
                return hResult;
            }
            return -1;
        }

        public void GetRendererType(out Renderer value) => value = m_preview;
        public void SetRendererType(Renderer value)
        {
            // Ignored while running, like SetDecoderType.
            if (m_running) return;
            m_preview = value;
        }

        /// <summary>
        /// Clamps dBVal to -100..0 and scales by 100 into IBasicAudio units: -30 becomes -3000, and
        /// -250 is clamped to -100, giving -10000. Without a graph nothing is set and 0 is
        /// returned.
        /// </summary>
        public int SetAudioVolume(int dBVal)
        {
            if (m_audio != null)
            {
                if (dBVal < -100) dBVal = -100;
                if (dBVal > 0) dBVal = 0;
                return m_audio.put_Volume(dBVal * 100);
            }
            return 0;
        }
    }
}
