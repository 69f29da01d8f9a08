/*
 * Plays an RTSP stream through a DirectShow filter graph and can also record it. StartPreview and
 * StartRecord each build a fresh graph from the stored source URI, decoder choice and renderer
 * choice. Video runs from the RTSP source through a sample grabber to the chosen decoder and a
 * windowless renderer. When the source has an audio pin, audio runs through an optional decoder
 * and a second grabber. The record graph also splits the video before decoding and the audio after
 * its decoder through tee filters into dump filters that write .264 and .wav files. Runtime calls
 * use interface fields cached during the build, and StopStream, also reached from Dispose and the
 * finalizer, releases them all and clears the running flags.
 */
using System;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using DirectShowLib;
namespace RenvoLor
{
    public class Onvif:IDisposable
    {
        /// <summary>  Return code for methods that fail. </summary>
        public enum ErrorType
        {
            /// <summary>
            /// Failure codes are negative so they stay apart from S_OK (0). The same methods return
            /// them as int alongside HRESULTs from DirectShow; for example StartPreview returns
            /// Running (-3) when a preview is already up.
            /// </summary>
            Success = 0,
            Unspecified = -1,
            NotRunning = -2,
            Running = -3,
            Timeout = -4
        }

        /// <summary>  Hardware acceleration for RTSP stream decoding. </summary>
        public enum Decoder
        {
            /// <summary>
            /// Microsoft and Broadcom each select their own decoder filter in AddVideoDecoder. The
            /// other four values all select the LAV decoder and differ only in the hardware
            /// acceleration mode it is given.
            /// </summary>
            Microsoft, DXVA2Native, DXVA2Copyback, IntelQuickSync, Broadcom, NoAcceleration
        }

        /// <summary>  Video renderer type. </summary>
        public enum Renderer
        {
            /// <summary>
            /// Decides which renderer filter AddVideoRenderer creates, and so which set of control
            /// fields (VMR-7, VMR-9 or EVR) the repaint, resize and snapshot methods use.
            /// </summary>
            Vmr7, Vmr9, Evr
        }

        #region Member Variables
        // Capture properties
        private IntPtr m_handle;                                        // Control's HWND
        /// <summary>
        /// Read only while a graph is built, so a change takes effect at the next start.
        /// </summary>
        private Onvif.Decoder m_accel = Onvif.Decoder.Microsoft;        // Hardware acceleration for video decoder
        /// <summary>
        /// Base name without extension; SetFileName appends ".264" and ".wav" for the two dump
        /// filters.
        /// </summary>
        private string m_file;                                          // H264 output file
        /// <summary>
        /// Has to be set through SetSource before a start, because AddVideoSplitter calls Replace
        /// on it and a null value throws there.
        /// </summary>
        private string m_src;                                           // URI for onvif stream
        // Status variables
        private bool m_previewRunning;                                  // Is the render graph running?
        /// <summary>
        /// Set only by StartRecord, together with m_previewRunning, and cleared by StopStream.
        /// </summary>
        private bool m_recordRunning;                                   // Is a recording in progress?
        // Callbacks
        private SampleGrabberCB m_vCallback;                            // Callback for SampleGrabber
        /// <summary>
        /// Created anew on each registration and set to null when the callback is cleared.
        /// </summary>
        private SampleGrabberCB m_aCallback;                            // Callback for audio SampleGrabber
        // Graph properties
        private IGraphBuilder m_graph = null;                           // Graph builder object
        private IBaseFilter m_capture = null;                           // Capture source filter object
        private IBaseFilter m_aSample = null;                           // Audio sampler
        private IBaseFilter m_aDecoder = null;                          // Audio decoder filter object
        private IBaseFilter m_vSample = null;                           // Video sampler
        private IBaseFilter m_vDecoder = null;                          // Video decoder filter object
        private IBaseFilter m_vRenderer = null;                         // Video renderer filter object
        private IBaseFilter m_aTee = null;                              // Audio tee filter object
        private IBaseFilter m_vTee = null;                              // Video tee filter object
        private IBaseFilter m_aDump = null;                             // WAV file output filter object
        private IBaseFilter m_vDump = null;                             // H264 file output filter object
        private IFileSourceFilter m_source = null;                      // Capture source file source control
        /// <summary>
        /// This field and the next two are the graph object itself seen through other interfaces,
        /// so StopStream only nulls them and releases m_graph once.
        /// </summary>
        private IMediaControl m_media = null;                           // Media control for starting/stopping graphs
        private IMediaFilter m_filter = null;                           // Media filter for setting refclock
        private IBasicAudio m_aBasic = null;                            // Volume control
        /// <summary>
        /// Null until a graph is built; RegisterCallback needs it to install a callback.
        /// </summary>
        private ISampleGrabber m_vISample = null;                       // Video SampleGrabber interface
        private ISampleGrabber m_aISample = null;                       // Audio SampleGrabber interface
        private IVMRFilterConfig m_vV7Filt = null;                      // VMR-7 filter interface
        private IVMRWindowlessControl m_vV7Ctrl = null;                 // VMR-7 control interface
        private IVMRFilterConfig9 m_vV9Filt = null;                     // VMR-9 filter interface
        private IVMRWindowlessControl9 m_vV9Ctrl = null;                // VMR-9 control interface
        /// <summary>
        /// Only m_vMfCtrl, fetched through this service interface, is a separate object that
        /// StopStream releases; the other renderer fields are casts of m_vRenderer.
        /// </summary>
        private IMFGetService m_vMfSvc = null;                          // MFGetService interface EVR service
        private IMFVideoDisplayControl m_vMfCtrl = null;                // EVR control interface
        /// <summary>
        /// Queried from whichever renderer is in use; GetPreviewFramerate reads it.
        /// </summary>
        private IQualProp m_vQualProp = null;                           // Quality proprieties
        private Renderer m_preview = Renderer.Evr;                      // Video renderer

        // EVR video render service
        private static readonly Guid MrVideoRenderService = new Guid(0x1092A86Cu, (ushort)0xAB1A, (ushort)0x459A, 0xA3, 0x36, 0x83, 0x1F, 0xBC, 0x4D, 0x11, 0xFF);
        #endregion

        #region Constructor/Deconstructor
        /// <summary>  Constructor for the Onvif class. </summary>
        public Onvif()
        {
        }

        /// <summary>  Stops the stream and releases the graph. </summary>
        protected virtual void Dispose(bool disposing)
        {
            // Keeps the finalizer from tearing down a second time after an explicit Dispose. The
            // disposing flag is not consulted, so both paths call StopStream the same way.
            if (!this.disposedValue)
            {
                StopStream();
                disposedValue = true;
            }
        }
        private bool disposedValue;
        /// <summary>  Releases the resources used by the stream. </summary>
        public void Dispose()
        {
            Dispose(true);
            // After an explicit dispose the finalizer has nothing left to do, so it is suppressed.
            GC.SuppressFinalize(this);
        }

        ~Onvif()
        {
            // Runs the teardown when Dispose was never called.
            Dispose(false);
        }
        #endregion

        #region Graph building
        /// <summary>  Add the video decoder to the graph.  </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void AddVideoDecoder()
        {
            // Creates the decoder chosen by m_accel and adds it to the graph; the callers connect
            // it afterwards, and m_graph must already exist. Example: DXVA2Copyback creates the
            // LAV decoder and gives it HWAccel_DXVA2.
            if (m_accel == Decoder.Microsoft)
            {
                m_vDecoder = new MicrosoftDTVDVDVideoDecoder() as IBaseFilter;
            }
            else if (m_accel == Onvif.Decoder.Broadcom)
            {
                m_vDecoder = new BroadcomVideoDecoder() as IBaseFilter;
            }
            else
            {
                m_vDecoder = new LAVVideoDecoder() as IBaseFilter;
                var lavSettings = m_vDecoder as ILAVVideoSettings;
                // Set before the other LAV settings so that they apply to this filter instance
                // rather than to stored configuration.
                lavSettings.SetRuntimeConfig(true);
                lavSettings.SetTrayIcon(false);
                // Starts at no acceleration. The switch covers only the LAV-backed values, because
                // Microsoft and Broadcom never reach this branch.
                var eHA = LAVHWAccel.HWAccel_None;
                switch (m_accel)
                {
                    case Decoder.DXVA2Native:
                        eHA = LAVHWAccel.HWAccel_DXVA2Native;
                        break;
                    case Decoder.DXVA2Copyback:
                        eHA = LAVHWAccel.HWAccel_DXVA2;
                        break;
                    case Decoder.IntelQuickSync:
                        eHA = LAVHWAccel.HWAccel_QuickSync;
                        break;
                    case Decoder.NoAcceleration:
                        eHA = LAVHWAccel.HWAccel_None;
                        break;
                }
                lavSettings.SetHWAccel(eHA);
            }
            // Added under a fixed name. The decoder's pins are found later by direction, not by
            // name.
            m_graph.AddFilter(m_vDecoder, "Video Decoder");
        }

        /// <summary>  Add the specified renderer to the graph.  </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void AddVideoRenderer()
        {
            // Each case creates the renderer and keeps the interfaces that RepaintPreview,
            // ResizePreview and TakeSnapshot use for that renderer.
            switch (m_preview)
            {
                case Renderer.Vmr7:
                    m_vRenderer = new VideoMixingRenderer() as IBaseFilter;
                    m_vV7Filt = m_vRenderer as IVMRFilterConfig;
                    // In windowless mode the renderer has no window of its own. The video is drawn
                    // into the handle handed over in RepaintPreview, and the mode is set here
                    // before the filter is connected.
                    m_vV7Filt.SetRenderingMode(VMRMode.Windowless);
                    // One stream gives the single input pin "VMR Input0" that the graph builders
                    // connect to.
                    m_vV7Filt.SetNumberOfStreams(1);
                    m_vV7Ctrl = m_vRenderer as IVMRWindowlessControl;
                    // No aspect correction, so the picture is stretched to the rectangle given to
                    // ResizePreview.
                    m_vV7Ctrl.SetAspectRatioMode(VMRAspectRatio.None);
                    break;
                case Renderer.Vmr9:
                    m_vRenderer = new VideoMixingRenderer9() as IBaseFilter;
                    m_vV9Filt = m_vRenderer as IVMRFilterConfig9;
                    m_vV9Filt.SetRenderingMode(VMRMode9.Windowless);
                    m_vV9Filt.SetNumberOfStreams(1);
                    m_vV9Ctrl = m_vRenderer as IVMRWindowlessControl9;
                    m_vV9Ctrl.SetAspectRatioMode(VMRAspectRatio9.None);
                    break;
                case Renderer.Evr:
                    m_vRenderer = new EnhancedVideoRenderer() as IBaseFilter;
                    m_vMfSvc = m_vRenderer as IMFGetService;
                    // The display control is not a cast of the filter. It is requested through
                    // IMFGetService with the render-service GUID and the interface's own IID,
                    // which are copied to locals because GetService takes both by ref.
                    var service = MrVideoRenderService;
                    var iid = typeof(IMFVideoDisplayControl).GUID;
                    m_vMfSvc.GetService(ref service, ref iid, out object objTmp);
                    m_vMfCtrl = objTmp as IMFVideoDisplayControl;
                    m_vMfCtrl.SetAspectRatioMode(MFVideoARMode.None);
                    break;
                default:
                    break;
            }
            // Queried for every renderer case, so GetPreviewFramerate has a source whichever
            // renderer is chosen.
            m_vQualProp = m_vRenderer as IQualProp;
            m_graph.AddFilter(m_vRenderer, "Video Renderer");
        }

        /// <summary>  Add the RTSP source to the graph.  The stream is requested over TCP
        ///            and loading is retried while the source reports a failure. </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private bool AddVideoSplitter()
        {
            // The URI is loaded before the filter joins the graph. The method returns false, which
            // aborts the build, only when the load keeps failing.
            m_capture = new RTSPSourceFilter() as IBaseFilter;
            m_source = m_capture as IFileSourceFilter;
            int hr = 0;
            byte loop = 0;
            do
            {
                // Only the generic failure HRESULT 0x80004005 (E_FAIL) triggers another attempt,
                // up to three attempts in all; any other result ends the loop. Trace: fail, fail,
                // success leaves loop at 3 with hr 0, so the check below passes and the filter is
                // added.
                hr = m_source.Load(m_src.Replace(@"rtsp://", @"rtspt://"), null);
                loop += 1;
            } while ((hr == unchecked((int)0x80004005)) && (loop < 3));
            // Both conditions are needed, because loop also reaches 3 when the third attempt
            // succeeds.
            if ((loop >= 3) && (hr == unchecked((int)0x80004005)))
                return false;
            m_graph.AddFilter(m_capture, "Capture");
            return true;
        }

        /// <summary>
        /// Looks up an audio renderer device and binds it to a filter. With a name given, the match
        /// is on a substring of the device name; otherwise it is on the exact name "Default
        /// DirectSound Device". When nothing matches, Find returns null, the dereference throws,
        /// and the catch hands back null.
        /// </summary>
        private void GetAudioOutputFilter(out IBaseFilter filter, string name = "")
        {
            DsDevice[] AudioRendererDevices = DsDevice.GetDevicesOfCat(FilterCategory.AudioRendererCategory);
            DsDevice device = null;
            try
            {
                if (name != "")
                    device = AudioRendererDevices.ToList().Find(x => x.Name.Contains(name));
                else
                    device = AudioRendererDevices.ToList().Find(x => x.Name == "Default DirectSound Device");

                device.Mon.BindToObject(null, null, typeof(IBaseFilter).GUID, out object filterObj);
                filter = (IBaseFilter)filterObj;
            }
            catch (Exception)
            {
                filter = null;
            }
            finally
            {
                // Every enumerated device is disposed, including the matched one, after its
                // moniker has been bound.
                foreach (DsDevice dev in AudioRendererDevices)
                {
                    dev.Dispose();
                }
            }
        }

        /// <summary>  Build the preview graph to be used by the pending Play()
        ///            method.  If only building a preview window instead of a
        ///            recording window, no audio components are instantiated.
        /// </summary>
        private int BuildPreviewGraph()
        {
            // Clear members
            int hr = 0;

            // Each build starts from a new graph. The three casts below are that same object, so
            // they stay valid only as long as m_graph does.
            m_graph = new FilterGraph() as IGraphBuilder;
            m_media = m_graph as IMediaControl;
            m_filter = m_graph as IMediaFilter;
            m_aBasic = m_graph as IBasicAudio;

            // Returns -1 when the RTSP source cannot load; the new graph stays in m_graph until
            // StopStream.
            if (!AddVideoSplitter())
                return -1;

            // The grabber sits ahead of the decoder, so a callback on it sees samples as they
            // leave the source, before decoding.
            m_vSample = new SampleGrabber() as IBaseFilter;
            m_vISample = m_vSample as ISampleGrabber;
            m_graph.AddFilter(m_vSample, "Video Sample");

            AddVideoDecoder();
            AddVideoRenderer();

            // The audio chain is built only when the source exposes a pin named "Audio". Without
            // it m_aSample stays null, which GetAudioSamplerate checks.
            var aPin = DsFindPin.ByName(m_capture, "Audio");
            if (aPin != null)
            {
                m_aSample = new SampleGrabber() as IBaseFilter;
                m_aISample = m_aSample as ISampleGrabber;
                m_graph.AddFilter(m_aSample, "Audio Sample");
            }

            // Connect pins
            var pin1 = DsFindPin.ByName(m_capture, "Video");
            // A source without a "Video" pin aborts the build with -1 after the filters are
            // already in the graph.
            if (pin1 == null)
                return -1;
            // Video path: source Video → grabber → decoder → renderer. IGraphBuilder.Connect may
            // insert intermediate filters between two pins when they cannot connect directly.
            var pin2 = DsFindPin.ByDirection(m_vSample, PinDirection.Input, 0);
            m_graph.Connect(pin1, pin2);

            var pin3 = DsFindPin.ByDirection(m_vSample, PinDirection.Output, 0);
            var pin4 = DsFindPin.ByDirection(m_vDecoder, PinDirection.Input, 0);
            m_graph.Connect(pin3, pin4);

            var pin5 = DsFindPin.ByDirection(m_vDecoder, PinDirection.Output, 0);
            // Found by name because the EVR and the VMRs name their first input pin differently.
            m_vRenderer.FindPin(m_preview == Renderer.Evr ? "EVR Input0" : "VMR Input0", out IPin pin6);
            m_graph.Connect(pin5, pin6);

            // Early HW accelerated decoders cannot output audio
            if (aPin != null)
            {
                // Find a known audio type
                IEnumMediaTypes pEnum;
                // Walks the audio pin's offered media types and stops at the first one with a
                // WAVEFORMATEX block; its format tag alone picks the decoder. Example: tag 0x07
                // adds the ACM wrapper, tag 0x55 adds the DTV-DVD audio decoder, and any other tag
                // adds none.
                aPin.EnumMediaTypes(out pEnum);
                try
                {
                    bool found = false;
                    AMMediaType[] type = new AMMediaType[1];
                    while (pEnum.Next(1, type, IntPtr.Zero) == WinSDK.S_OK)
                    {
                        if (type[0].formatType == FormatType.WaveEx)
                        {
                            WaveFormatEx t = 
                                (WaveFormatEx)Marshal.PtrToStructure(type[0].formatPtr, 
                                                                     typeof(WaveFormatEx));
                            switch (t.wFormatTag)
                            {
                                case 0x06:  // alaw
                                case 0x07:  // ulaw
                                    // Can't use accelerated decoder.
                                    m_graph.AddFilter(m_aDecoder = new ACMWrapper() as IBaseFilter, "Audio Decoder");
                                    break;
                                case 0x50:  // mp2 - Same as mp3
                                case 0x55:  // mp3
                                case 0xff:  // aac
                                case 0x1600:// dolby digital audio (AC3)
                                case 0x1610:// dolby digital plus
                                    m_graph.AddFilter(m_aDecoder = new MicrosoftDTVDVDAudioDecoder() as IBaseFilter, "Audio Decoder");
                                    break;
                                default:
                                    // Unknown format
                                    break;
                            }
                            // Set for any WAVEFORMATEX type, known tag or not, so an unknown
                            // format also ends the search, and the audio pin is then wired
                            // straight to the grabber.
                            found = true;
                        }
                        // Each fetched type is freed before the loop tests found or fetches the
                        // next one.
                        DsUtils.FreeAMMediaType(type[0]);
                        if (found)
                            break;
                    }
                }
                finally
                {
                    // The enumerator is released even if marshalling a format throws.
                    Marshal.ReleaseComObject(pEnum);
                }

                //  Connect it all
                var aPin1 = DsFindPin.ByDirection(m_aSample, PinDirection.Input, 0);
                // With a decoder the chain is source Audio → decoder → grabber; without one the
                // pin goes straight to the grabber.
                if (m_aDecoder != null)
                {
                    var aPin2 = DsFindPin.ByDirection(m_aDecoder, PinDirection.Input, 0);
                    m_graph.Connect(aPin, aPin2);
                    var aPin3 = DsFindPin.ByDirection(m_aDecoder, PinDirection.Output, 0);
                    m_graph.Connect(aPin3, aPin1);
                }
                else
                {
                    m_graph.Connect(aPin, aPin1);
                }
                var aPin4 = DsFindPin.ByDirection(m_aSample, PinDirection.Output, 0);
                // Render lets the graph builder complete the chain from the grabber's output to a
                // renderer of its own choosing.
                m_graph.Render(aPin4);
            }
            // Reaching this point always returns 0.
            return hr;
        }

        /// <summary>  Build the capture graph used for recording a stream for later postprocessing.
        /// </summary>
        private int BuildRecordGraph(bool muteaudio)
        {
            // Clear members
            int hr = 0;
            // Starts like the preview build. The record graph differs by a tee on each stream and
            // by dump filters that get their file names in StartRecord.
            m_graph = new FilterGraph() as IGraphBuilder;
            m_media = m_graph as IMediaControl;
            m_filter = m_graph as IMediaFilter;
            m_aBasic = m_graph as IBasicAudio;

            if (!AddVideoSplitter())
                return -1;

            m_vSample = new SampleGrabber() as IBaseFilter;
            m_vISample = m_vSample as ISampleGrabber;
            m_graph.AddFilter(m_vSample, "Video Sample");

            // The Infinite Pin Tee adds a new output pin each time an existing one is connected,
            // so the order of the connections below matters.
            m_vTee = new InfTee() as IBaseFilter;
            m_graph.AddFilter(m_vTee, "Video Tee");
            m_vDump = new DumpFilter() as IBaseFilter;
            m_graph.AddFilter(m_vDump, "Video Dump");

            AddVideoDecoder();
            AddVideoRenderer();

            var aPin = DsFindPin.ByName(m_capture, "Audio");
            if (aPin != null)
            {
                m_aSample = new SampleGrabber() as IBaseFilter;
                m_aISample = m_aSample as ISampleGrabber;
                m_graph.AddFilter(m_aSample, "Audio Sample");

                m_aTee = new InfTee() as IBaseFilter;
                m_graph.AddFilter(m_aTee, "Audio Tee");
                // With muteaudio no audio dump filter is created, so m_aDump stays null and
                // SetFileName skips the .wav name.
                if (!muteaudio)
                {
                    m_aDump = new DumpFilter() as IBaseFilter;
                    m_graph.AddFilter(m_aDump, "Audio Dump");
                }

            }

            // Connect Video pins
            var pin1 = DsFindPin.ByName(m_capture, "Video");
            if (pin1 == null)
                return -1;
            var pin2 = DsFindPin.ByDirection(m_vSample, PinDirection.Input, 0);
            m_graph.Connect(pin1, pin2);

            // Video path: source Video → grabber → tee. Tee output 0 goes to the dump, which
            // stores the undecoded stream, and tee output 1 goes to the decoder and then the
            // renderer.
            var pin3 = DsFindPin.ByDirection(m_vSample, PinDirection.Output, 0);
            var pin4 = DsFindPin.ByDirection(m_vTee, PinDirection.Input, 0);
            m_graph.Connect(pin3, pin4);

            var pin5 = DsFindPin.ByDirection(m_vTee, PinDirection.Output, 0);
            var pin6 = DsFindPin.ByDirection(m_vDump, PinDirection.Input, 0);
            m_graph.Connect(pin5, pin6);

            // Output pin 1 exists only after output 0 has been connected above, so this lookup has
            // to follow that connection.
            var pin7 = DsFindPin.ByDirection(m_vTee, PinDirection.Output, 1);
            var pin8 = DsFindPin.ByDirection(m_vDecoder, PinDirection.Input, 0);
            m_graph.Connect(pin7, pin8);

            var pin9 = DsFindPin.ByDirection(m_vDecoder, PinDirection.Output, 0);
            m_vRenderer.FindPin(m_preview == Renderer.Evr ? "EVR Input0" : "VMR Input0", out IPin pin10);
            m_graph.Connect(pin9, pin10);

            // Early HW accelerated decoders cannot output audio
            if (aPin != null)
            {
                // Find a known audio type
                IEnumMediaTypes pEnum;
                // Same first-WAVEFORMATEX selection of the audio decoder as in BuildPreviewGraph.
                aPin.EnumMediaTypes(out pEnum);
                try
                {
                    bool found = false;
                    AMMediaType[] type = new AMMediaType[1];
                    while (pEnum.Next(1, type, IntPtr.Zero) == WinSDK.S_OK)
                    {
                        if (type[0].formatType == FormatType.WaveEx)
                        {
                            WaveFormatEx t =
                                (WaveFormatEx)Marshal.PtrToStructure(type[0].formatPtr,
                                                                     typeof(WaveFormatEx));
                            switch (t.wFormatTag)
                            {
                                case 0x06:  // alaw
                                case 0x07:  // ulaw
                                    // Can't use accelerated decoder.
                                    m_graph.AddFilter(m_aDecoder = new ACMWrapper() as IBaseFilter, "Audio Decoder");
                                    break;
                                case 0x50:  // mp2 - Same as mp3
                                case 0x55:  // mp3
                                case 0xff:  // aac
                                case 0x1600:// dolby digital audio (AC3)
                                case 0x1610:// dolby digital plus
                                    m_graph.AddFilter(m_aDecoder = new MicrosoftDTVDVDAudioDecoder() as IBaseFilter, "Audio Decoder");
                                    break;
                                default:
                                    // Unknown format
                                    break;
                            }
                            found = true;
                        }
                        DsUtils.FreeAMMediaType(type[0]);
                        if (found)
                            break;
                    }
                }
                finally
                {
                    Marshal.ReleaseComObject(pEnum);
                }

                //  Connect it all
                var aPin1 = DsFindPin.ByDirection(m_aSample, PinDirection.Input, 0);
                if (m_aDecoder != null)
                {
                    var aPin2 = DsFindPin.ByDirection(m_aDecoder, PinDirection.Input, 0);
                    m_graph.Connect(aPin, aPin2);
                    var aPin3 = DsFindPin.ByDirection(m_aDecoder, PinDirection.Output, 0);
                    m_graph.Connect(aPin3, aPin1);
                }
                else
                {
                    m_graph.Connect(aPin, aPin1);
                }
                var aPin4 = DsFindPin.ByDirection(m_aSample, PinDirection.Output, 0);
                var aPin5 = DsFindPin.ByDirection(m_aTee, PinDirection.Input, 0);
                // Audio leaves the grabber into the tee. Unless muted, output 0 feeds the .wav
                // dump; output 1 is handed to Render.
                m_graph.Connect(aPin4, aPin5);
                if (!muteaudio)
                {
                    IPin aPin6 = DsFindPin.ByDirection(m_aTee, PinDirection.Output, 0);
                    IPin aPin7 = DsFindPin.ByDirection(m_aDump, PinDirection.Input, 0);
                    m_graph.Connect(aPin6, aPin7);
                }

                var aPin8 = DsFindPin.ByDirection(m_aTee, PinDirection.Output, 1);
                m_graph.Render(aPin8);
            }
            // Reaching this point always returns 0.
            return hr;
        }
        #endregion

        #region FilterGraph methods
        /// <summary>  Monitor for complete playback or device-lost and set a flag
        ///            for the owning control. </summary>
        public bool DeviceLost()
        {
            // Without a graph there are no events to read.
            if (m_graph == null)
                return false;

            IMediaEventEx media = m_graph as IMediaEventEx;
            int i = WinSDK.S_OK;
            // Drains the graph's event queue, waiting at most 20 ms for each GetEvent. It returns
            // true at the first Complete, ErrorAbort or DeviceLost event and discards any other
            // event after freeing its parameters. An empty queue makes GetEvent return a failure
            // code, which ends the loop with false.
            while (i == WinSDK.S_OK)
            {
                EventCode code;
                IntPtr p1, p2;
                i = media.GetEvent(out code, out p1, out p2, 20);
                if (i == WinSDK.S_OK)
                {
                    // Parameters are freed before the code is tested. The free's result replaces
                    // i, so a failed free also ends the loop.
                    i = media.FreeEventParams(code, p1, p2);
                    if (code == EventCode.Complete)
                        return true;
                    else if (code == EventCode.ErrorAbort)
                        return true;
                    else if (code == EventCode.DeviceLost)
                        return true;
                }
            }
            return false;
        }

        /// <summary> Register for event notifications. </summary>
        public void SetNotify(IntPtr hNotifyApp, int mNotifyMsg)
        {
            // Has effect only once a start has built a graph. Each start builds a new graph, so
            // the window has to be registered again after every start.
            if (m_graph == null)
                return;
            (m_graph as IMediaEventEx).SetNotifyWindow(hNotifyApp, mNotifyMsg, IntPtr.Zero);
        }

        /// <summary>  Repaint the video window.  Member wnd contains the latest
        ///            handle obtained via a windows message. </summary>
        public int RepaintPreview(IntPtr handle = new IntPtr())
        {
            // A non-zero handle replaces the stored one, so later calls with the default argument
            // reuse it.
            if (handle != IntPtr.Zero)
                m_handle = handle;
            if (!m_previewRunning)
                return (int)ErrorType.NotRunning;
            // The returned value is the result of attaching the window, such as SetVideoWindow's
            // HRESULT for the EVR; the repaint call's own result is not returned.
            int hr = -1;
            switch (m_preview)
            {
                case Renderer.Vmr7:
                    hr = m_vV7Ctrl.SetVideoClippingWindow(m_handle);
                    m_vV7Ctrl.RepaintVideo(m_handle, (new ManagedDC(m_handle)).pointer);
                    break;
                case Renderer.Vmr9:
                    hr = m_vV9Ctrl.SetVideoClippingWindow(m_handle);
                    m_vV9Ctrl.RepaintVideo(m_handle, (new ManagedDC(m_handle)).pointer);
                    break;
                case Renderer.Evr:
                    hr = m_vMfCtrl.SetVideoWindow(m_handle);
                    m_vMfCtrl.RepaintVideo();
                    break;
                default:
                    break;
            }
            return hr;
        }

        /// <summary>  Resize the video window.  Member wnd contains the latest
        ///            size obtained via a windows message.
        /// </summary>
        public int ResizePreview(DsRect rect)
        {
            // The source rectangle is null, so the whole frame is placed into rect and stretched
            // to it.
            if (!m_previewRunning)
                return (int)ErrorType.NotRunning;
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

        /// <summary>  Takes a snapshot from the preview panel and saves it
        /// </summary>
        public int TakeSnapshot(ref byte[] data, ref int size)
        {
            // Fills data with the current frame's pixels and size with their byte count. data must
            // already be long enough, because Marshal.Copy into a shorter array throws.
            int hr = 0;
            IntPtr dib = IntPtr.Zero;
            BitmapInfoHeader bitmap = new BitmapInfoHeader();
            // The EVR call needs the header's size filled in. For the VMRs the header is read back
            // from the image, which replaces this value with the header's own size.
            bitmap.Size = Marshal.SizeOf(typeof(BitmapInfoHeader));
            switch (m_preview)
            {
                case Renderer.Vmr7:
                    // The VMR returns one block holding the header followed by the pixels, so the
                    // pixels start bitmap.Size bytes in. Example: a 640×480 frame at 32 bits gives
                    // 640 × 480 × 4 = 1,228,800 bytes.
                    hr = m_vV7Ctrl.GetCurrentImage(out dib);
                    if (hr < 0)
                        return hr;     // Do nothing if failure
                    Marshal.PtrToStructure(dib, bitmap);
                    size = bitmap.Width * bitmap.Height * (bitmap.BitCount / 8);
                    Marshal.Copy(new IntPtr(dib.ToInt64() + bitmap.Size), data, 0, size);
                    break;
                case Renderer.Vmr9:
                    hr = m_vV9Ctrl.GetCurrentImage(out dib);
                    if (hr < 0)
                        return hr;     // Do nothing if failure
                    Marshal.PtrToStructure(dib, bitmap);
                    size = bitmap.Width * bitmap.Height * (bitmap.BitCount / 8);
                    Marshal.Copy(new IntPtr(dib.ToInt64() + bitmap.Size), data, 0, size);
                    break;
                case Renderer.Evr:
                    // Workaround for EVR composition issues;
                    var zoom = new MFVideoNormalizedRect();
                    var zoom1 = new DsRect();
                    // The current position is saved so it can be restored after the capture,
                    // whether or not GetCurrentImage succeeds.
                    m_vMfCtrl.GetVideoPosition(zoom, zoom1);
                    var rect = zoom1;
                    rect.left = 0;
                    rect.top = 0;
                    rect.right = 0;     // Setting right,bottom to 0,0 results in default size
                    rect.bottom = 0;
                    m_vMfCtrl.SetVideoPosition(zoom, rect);
                    // The EVR fills bitmap separately and returns only the pixel block in dib,
                    // with its length in dibSize.
                    hr = m_vMfCtrl.GetCurrentImage(bitmap, out dib, out int dibSize, out _);
                    //restore position
                    m_vMfCtrl.SetVideoPosition(zoom, zoom1);
                    if (hr < 0)
                        return hr;     // Do nothing if failure
                    Marshal.Copy(dib, data, 0, dibSize);
                    size = dibSize;
                    break;
                default:
                    break;
            }
            // Reached only after a successful capture or for an unmatched renderer, where dib is
            // still zero and FreeCoTaskMem does nothing.
            Marshal.FreeCoTaskMem(dib);
            return hr;
        }

        /// <summary>
        /// Always returns 0. StartRecord also sets the flag, so a recording reports true here.
        /// </summary>
        public int GetPreviewStatus(ref bool value)
        {
            value = m_previewRunning;
            return 0;
        }

        /// <summary>
        /// Always returns 0.
        /// </summary>
        public int GetRecordStatus(ref bool value)
        {
            value = m_recordRunning;
            return 0;
        }

        /// <summary>  Gets the audio stream sample rate.</summary>
        public int GetAudioSamplerate(ref int value)
        {
            // Reads the rate from the connection type of the audio grabber's output pin, so it
            // needs a started graph with an audio chain. A connection without WAVEFORMATEX, or any
            // exception, gives -1, and the media type is freed in every case.
            if (!m_previewRunning && !m_recordRunning)
                return (int)ErrorType.NotRunning;

            if (m_aSample == null)
                return (int)ErrorType.NotRunning;

            AMMediaType media = new AMMediaType();
            try
            {
                var aPin4 = DsFindPin.ByDirection(m_aSample, PinDirection.Output, 0);
                aPin4.ConnectionMediaType(media);
                if (media.formatType == FormatType.WaveEx)
                {
                    WaveFormatEx audio = (WaveFormatEx)Marshal.PtrToStructure(media.formatPtr, typeof(WaveFormatEx));
                    value = audio.nSamplesPerSec;
                    return 0;
                }
                return -1;
            }
            catch
            {
                return -1;
            }
            finally
            {
                DsUtils.FreeAMMediaType(media);
            }
        }

        /// <summary>
        ///  Get whether the audio plays: volume 0 is no attenuation, as SetAudioVolume(0) sets it
        /// </summary>
        /// <param name="value">Set to true when the volume is 0.</param>
        public int GetAudioStatus(ref bool value)
        {
            // An IBasicAudio volume of 0 means no attenuation, so value is true only then. Without
            // a graph value is false, and both paths return 0.
            if (m_aBasic != null)
            {
                m_aBasic.get_Volume(out int temp);
                if (temp == 0)
                    value = true;
                else
                    value = false;
                return 0;
            }
            value = false;
            return 0;
        }

        /// <summary>  Play the preview graph. </summary>
        public int StartPreview()
        {
            // Refused while running. Otherwise each call builds a new graph, and a failed build
            // returns its -1 without running anything.
            if (m_previewRunning)
                return (int)ErrorType.Running;
            int hr = BuildPreviewGraph();
            if (hr != 0)
                return hr;
            // With no reference clock the renderers present samples as they arrive instead of
            // scheduling them by time stamp.
            m_filter.SetSyncSource(null);
            hr = m_media.Run();
            if (hr >= 0)
            {
                FilterState state;
                // Waits up to 3000 ms for the state change. An S_OK that reports any state other
                // than Running returns Unspecified. Any other non-negative result, such as a state
                // still in transition, marks the preview running and is returned as is.
                hr = m_media.GetState(3000, out state);
                if (hr == WinSDK.S_OK && state != FilterState.Running)
                    return (int)ErrorType.Unspecified;
                m_previewRunning = true;
            }
            return hr;
        }

        /// <summary>  Play the recording graph.  </summary>
        public int StartRecord(bool muteaudio = false)
        {
            // Refused while any graph runs, because StartRecord sets m_previewRunning as well.
            if (m_previewRunning)
                return (int)ErrorType.Running;
            int hr = BuildRecordGraph(muteaudio);
            if (hr != 0)
                return hr;
            // Called after the build so the new dump filters get their names; m_recordRunning is
            // still false here, so SetFileName accepts the call. Example: m_file "cam" gives
            // "cam.264" and, unless muted, "cam.wav".
            SetFileName(m_file);
            m_filter.SetSyncSource(null);
            hr = m_media.Run();
            if (hr >= 0)
            {
                FilterState state;
                hr = m_media.GetState(3000, out state);
                if (hr == WinSDK.S_OK && state != FilterState.Running)
                    return (int)ErrorType.Unspecified;
                m_previewRunning = true;
                m_recordRunning = true;
            }
            return hr;
        }

        /// <summary>  Tear down the graph and free resources. </summary>
        public int StopStream()
        {
            // Clears both flags, stops the graph, then removes and releases each filter and drops
            // each cached interface. Once m_graph is null, a second call returns 0 at the check
            // below, which is how Dispose and the finalizer can both reach it.
            m_previewRunning = false;
            m_recordRunning = false;
            // Stop the graph
            m_media?.Stop();
            // Without a graph there is nothing to remove or release.
            if (m_graph == null)
                return 0;
            // Release capture device
            m_graph.RemoveFilter(m_capture);
            if (m_capture != null)
                Marshal.ReleaseComObject(m_capture);
            m_capture = null;
            m_source = null; // Same as m_capture to avoid double releasing         
            // Release sample filters
            m_graph.RemoveFilter(m_vSample);
            if (m_vSample != null) 
                Marshal.ReleaseComObject(m_vSample);
            m_vSample = null;
            m_vISample = null;
            m_graph.RemoveFilter(m_vTee);
            if (m_vTee != null)
                Marshal.ReleaseComObject(m_vTee);
            m_vTee = null;
            m_graph.RemoveFilter(m_vDecoder);
            if (m_vDecoder != null)
                Marshal.ReleaseComObject(m_vDecoder);
            m_vDecoder = null;
            // Release renderer
            if (m_vMfCtrl != null) 
                Marshal.ReleaseComObject(m_vMfCtrl);
            m_vMfCtrl = null;
            m_graph.RemoveFilter(m_vRenderer);
            if (m_vRenderer != null)
                Marshal.ReleaseComObject(m_vRenderer);
            m_vRenderer = null;

            // These are casts of the renderer released above, so they are only set to null.
            m_vV7Ctrl = null;
            m_vV7Filt = null;
            m_vV9Ctrl = null;
            m_vV9Filt = null;
            m_vMfSvc = null;
            m_vQualProp = null;

            // Release audio sample filters
            m_graph.RemoveFilter(m_aSample);
            if (m_aSample != null)
                Marshal.ReleaseComObject(m_aSample);
            m_aSample = null;
            m_aISample = null;
            m_graph.RemoveFilter(m_aTee);
            if (m_aTee != null)
                Marshal.ReleaseComObject(m_aTee);
            m_aTee = null;
            m_graph.RemoveFilter(m_aDecoder);
            if (m_aDecoder != null)
                Marshal.ReleaseComObject(m_aDecoder);
            m_aDecoder = null;

            // Release dump filters
            m_graph.RemoveFilter(m_aDump);
            if (m_aDump != null)
                Marshal.ReleaseComObject(m_aDump);
            m_aDump = null;
            m_graph.RemoveFilter(m_vDump);
            if (m_vDump != null)
                Marshal.ReleaseComObject(m_vDump);
            m_vDump = null;

            // Release graph components
            if (m_graph != null)
                Marshal.ReleaseComObject(m_graph);
            m_graph = null;
            // The media control, media filter and audio interfaces are casts of the graph released
            // above, so they are only set to null.
            m_filter = null;
            m_media = null;
            m_aBasic = null;
            return 0;
        }

        /// <summary>  set sampler callback for image date </summary>
        public int RegisterCallback(SampleGrabberCB.callback cb)
        {
            // Installs cb on the video grabber through a fresh SampleGrabberCB, or clears the
            // callback when cb is null. Mode 0 makes the grabber call the sample callback rather
            // than the buffer callback. A non-null cb needs a built graph, because m_vISample is
            // null before a start; clearing without a graph returns 0.
            int hr = -1;
            if (cb != null)
            {
                m_vCallback = new SampleGrabberCB();
                m_vCallback.sampleEvent += cb;
                hr = m_vISample.SetCallback(m_vCallback, 0);
            }
            else
            {
                m_vCallback = null;
                hr = m_vISample != null ? m_vISample.SetCallback(null, 0) : 0;
            }
            return hr;
        }

        public void GetDecoderType(out Onvif.Decoder value)
        {
            value = m_accel;
        }

        /// <summary>
        /// Ignored without notice while a preview or recording runs; the value is used at the next
        /// start.
        /// </summary>
        public void SetDecoderType(Onvif.Decoder value)
        {
            if (m_previewRunning)
                return;
            m_accel = value;
        }

        /// <summary>
        /// IQualProp reports frames per second times 100, so a raw 2997 becomes 29.97. The return
        /// value carries the HRESULT, or -2 as a float when nothing runs.
        /// </summary>
        public float GetPreviewFramerate(ref float value)
        {
            if (!m_previewRunning)
                return (int)ErrorType.NotRunning;
            if (m_vQualProp != null)
            {
                int hr = m_vQualProp.get_AvgFrameRate(out int temp1);
                value = temp1 / 100F;
                return hr;
            }
            return -1;
        }


        public void GetRendererType(out Onvif.Renderer value)
        {
            value = m_preview;
        }

        /// <summary>
        /// Ignored without notice while running, like SetDecoderType; the value is used at the next
        /// build.
        /// </summary>
        public void SetRendererType(Onvif.Renderer value)
        {
            if (m_previewRunning)
                return;
            m_preview = value;
        }

        /// <summary>
        /// Refused only while recording. Otherwise the name is stored for the next StartRecord and,
        /// if dump filters already exist, passed to them right away with ".264" and ".wav"
        /// appended.
        /// </summary>
        public int SetFileName(string file)
        {
            if (m_recordRunning)
                return (int)ErrorType.Running;
            m_file = file;
            if (m_vDump != null)
            {
                var vFile = m_vDump as IFileSinkFilter;
                vFile.SetFileName(file + ".264", null);
            }
            if (m_aDump != null)
            {
                var aFile = m_aDump as IFileSinkFilter;
                aFile.SetFileName(file + ".wav", null);
            }
            return 0;
        }

        /// <summary>
        /// Refused while running; the stored URI is read at the next start.
        /// </summary>
        public int SetSource(string src)
        {
            if (m_previewRunning)
                return (int)ErrorType.Running;
            m_src = src;
            return 0;
        }

        public int RegisterAudioCallback(SampleGrabberCB.callback cb)
        {
            // The audio grabber exists only after a start on a stream with an audio pin.
            if (m_aISample == null)
                return (int)ErrorType.NotRunning;
            // A fresh callback object is installed with mode 0, as for video; a null cb clears the
            // grabber's callback instead.
            if (cb != null)
            {
                m_aCallback = new SampleGrabberCB();
                m_aCallback.sampleEvent += cb;
                return m_aISample.SetCallback(m_aCallback, 0);
            }
            m_aCallback = null;
            return m_aISample.SetCallback(null, 0);
        }

        /// <summary>
        /// Clamps dBVal to the range -100 to 0 dB and converts it to the hundredths of a decibel
        /// that IBasicAudio takes. Example: -25 becomes -2500, and 10 is clamped to 0, full volume.
        /// Without a graph nothing is set and 0 is returned.
        /// </summary>
        public int SetAudioVolume(int dBVal)
        {
            if (m_aBasic != null)
            {
                if (dBVal < -100)
                    dBVal = -100;
                if (dBVal > 0)
                    dBVal = 0;
                return m_aBasic.put_Volume(dBVal * 100);
            }
            return 0;
        }

        #endregion
    }
}
