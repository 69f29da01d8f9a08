using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Security.Tokens;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows.Interop;
using System.Xml;
using RenvoLor;
using Microsoft.VisualBasic.CompilerServices;

namespace VideoLibrary
{
    /// <summary>
    /// The explicit IVideoDevice members forward to internal members of the same name (CameraStatus
    /// reads its backing field), so library code can call the internal methods directly while
    /// outside callers go through the interface.
    /// </summary>
    class VD_Onvif : IVideoDevice
    {
        // camera options
        private bool onvif;
        /// <summary>
        /// Host name or IP address taken from the constructor's serial argument; every SOAP
        /// endpoint, RTSP fallback and HTTP request is built from it, and its last two
        /// dot-separated parts also feed the derived password.
        /// </summary>
        private string address;
        private string username;
        private string password;
        /// <summary>
        /// Base64 of "username:password", built once in the constructor and sent as the HTTP Basic
        /// Authorization header by the camera-specific requests that set that header.
        /// </summary>
        private string authB64;
        /// <summary>
        /// Selects the camera-specific path: 0 from the constructor means generic ONVIF,
        /// TestSMTSECK sets 2 and TestSMTSECS sets 3. Every dispatch method (time, configuration,
        /// overlays, audio gain) and ImageOSDSupported read it at call time, so a call made before
        /// the background probes finish takes the generic path.
        /// </summary>
        private int smtsonvif;

        // onvif api
        private TextMessageEncodingBindingElement message;
        private HttpTransportBindingElement transport;
        private TransportSecurityBindingElement security;
        /// <summary>
        /// One binding, made of security, then text encoding, then HTTP transport, shared by all
        /// three ONVIF clients; InitializeOnvifAPI changes its elements before the clients are
        /// created from it.
        /// </summary>
        private CustomBinding bind;
        private EndpointAddress endpoint;
        private OnvifDevice.DeviceClient device;
        private OnvifImaging.ImagingPortClient imaging;
        private OnvifMedia.MediaClient media;
        /// <summary>
        /// Profile token of the widest profile chosen in SetOnvifMediaSource; GetInfo reads this
        /// profile's encoder configuration.
        /// </summary>
        private string token;
        /// <summary>
        /// Starts true and is cleared when SetOnvifMediaSource falls back to the bare RTSP address.
        /// </summary>
        private bool DUALSTREAMPREVIEW;

        // onvif controller
        private RenvoLor.Onvif Controller;

        // audio/video callbacks
        private readonly SampleGrabberCB.callback audioCB;
        /// <summary>
        /// Fixed 8192-byte buffer that AudioCallback copies each audio frame into before sending
        /// it; GetAudioVisualData hands out this same array, so readers see whatever the latest
        /// callback wrote.
        /// </summary>
        private readonly byte[] audioData;
        /// <summary>
        /// Byte count of the frame last copied into audioData, reported by GetAudioVisualData.
        /// </summary>
        private int audioSize;
        /// <summary>
        /// The delegate objects given to the controller are held in readonly fields, so they stay
        /// reachable from this instance for as long as it lives.
        /// </summary>
        private readonly SampleGrabberCB.callback videoCB;

        // udp
        private Socket udpAudSock;
        /// <summary>
        /// Send target for audio datagrams: the local endpoint the OS gave a throwaway UdpClient,
        /// whose port is passed to ffmpeg as UdpAudPort.
        /// </summary>
        private IPEndPoint udpAudEndp;
        /// <summary>
        /// Receives ffmpeg's local-stream output on UdpMediaPort; only created while local
        /// streaming is started, and drained by GetVideoData.
        /// </summary>
        private UdpClient udpMediaCli;
        private IPEndPoint udpMediaEndp;
        private Socket udpVidSock;
        private IPEndPoint udpVidEndp;
        /// <summary>
        /// Port numbers stay 0 until the matching start step picks one; a 0 audio port is also what
        /// StartFFMPEG passes when audio is muted.
        /// </summary>
        private int _UdpAudPort;
        private int UdpAudPort
        {
            get
            {
                return _UdpAudPort;
            }
            set
            {
                _UdpAudPort = value;
            }
        }
        private int _UdpMediaPort;
        private int UdpMediaPort
        {
            get
            {
                return _UdpMediaPort;
            }
            set
            {
                _UdpMediaPort = value;
            }
        }
        private int _UdpVidPort;
        private int UdpVidPort
        {
            get
            {
                return _UdpVidPort;
            }
            set
            {
                _UdpVidPort = value;
            }
        }

        // ffmpeg
        [AccessedThroughProperty("Ffmpeg")]
        private Process _Ffmpeg;
        /// <summary>
        /// The setter locks the instance and moves the Exited subscription from the previous
        /// process to the new one, so FFMPEGExited reacts only to the current process; assigning
        /// null just detaches the old one.
        /// </summary>
        private Process Ffmpeg
        {
            get
            {
                return this._Ffmpeg;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // A freshly built delegate still removes the earlier subscription, because
                // delegates with the same target and method compare equal.
                EventHandler exitedHandler = new EventHandler(this.FFMPEGExited);
                if (this._Ffmpeg != null)
                {
                    this._Ffmpeg.Exited -= exitedHandler;
                }
                this._Ffmpeg = value;
                if (this._Ffmpeg != null)
                {
                    this._Ffmpeg.Exited += exitedHandler;
                }
            }
        }
        /// <summary>
        /// Full ffmpeg output pattern set by SetRecordPath; empty until then, which also makes
        /// GetInfo skip its recording validity check.
        /// </summary>
        private string recordpath;
        /// <summary>
        /// Online-stream destination, set by SetConfig from the user settings or by SetStreamPath,
        /// whichever ran last.
        /// </summary>
        private string streampath;

        // VD on/off interface
        internal int DeviceID { get; set; }
        internal string DeviceName { get; set; }
        internal int FileTime { get; set; }
        string IVideoDevice.DeviceName { get => DeviceName; set => DeviceName = value; }
        int IVideoDevice.FileTime { get => FileTime; set => FileTime = value; }
        /// <summary>
        /// Constant onvif for this class, whichever HTTP interface smtsonvif selects.
        /// </summary>
        internal CameraType CameraType { get => CameraType.onvif; }
        CameraStatus IVideoDevice.CameraStatus { get => _CameraStatus; }
        /// <summary>
        /// The current previewing state is asked from the controller rather than taken from
        /// _previewing; with no controller the device reports that it is not previewing.
        /// </summary>
        internal bool GetCurrentStatus_Previewing() { if (Controller == null) { return false; } else { bool previewing = false; Controller.GetPreviewStatus(ref previewing); return previewing; } }
        bool IVideoDevice.GetCurrentStatus_Previewing() { return GetCurrentStatus_Previewing(); }
        /// <summary>
        /// Current recording is recordingactive, which StartingSharedStreams latches when a
        /// recording request is reconciled, not the _recording target flag.
        /// </summary>
        internal bool GetCurrentStatus_Recording() { if (Controller == null) { return false; } else { return recordingactive; } }
        bool IVideoDevice.GetCurrentStatus_Recording() { return GetCurrentStatus_Recording(); }
        /// <summary>
        /// Local and online streaming keep no separate current state, so the Current and Target
        /// queries return the same flags.
        /// </summary>
        internal bool GetCurrentStatus_LocalStreaming() { return _localstreaming; }
        bool IVideoDevice.GetCurrentStatus_LocalStreaming() { return GetCurrentStatus_LocalStreaming(); }
        internal bool GetCurrentStatus_OnlineStreaming() { return _onlinestreaming; }
        bool IVideoDevice.GetCurrentStatus_OnlineStreaming() { return GetCurrentStatus_OnlineStreaming(); }
        internal bool GetCurrentStatus_AudioPreviewing() { if (Controller == null) { return false; } else { bool audiopreviewing = false; Controller.GetAudioStatus(ref audiopreviewing); return audiopreviewing; } }
        bool IVideoDevice.GetCurrentStatus_AudioPreviewing() { return GetCurrentStatus_AudioPreviewing(); }
        /// <summary>
        /// Inactive until InitializeDevice completes, Active while running, Lost after a failed
        /// preview start or a device-lost notice; CloseDevice only turns Active into Inactive, so
        /// Lost survives a close.
        /// </summary>
        private CameraStatus _CameraStatus = CameraStatus.Inactive;
        internal bool GetTargetStatus_Previewing() { return _previewing; }
        bool IVideoDevice.GetTargetStatus_Previewing() { return GetTargetStatus_Previewing(); }
        internal bool GetTargetStatus_Recording() { return _recording; }
        bool IVideoDevice.GetTargetStatus_Recording() { return GetTargetStatus_Recording(); }
        internal bool GetTargetStatus_LocalStreaming() { return _localstreaming; }
        bool IVideoDevice.GetTargetStatus_LocalStreaming() { return GetTargetStatus_LocalStreaming(); }
        internal bool GetTargetStatus_OnlineStreaming() { return _onlinestreaming; }
        bool IVideoDevice.GetTargetStatus_OnlineStreaming() { return GetTargetStatus_OnlineStreaming(); }
        internal bool GetTargetStatus_AudioPreviewing() { return _audiopreviewing; }
        bool IVideoDevice.GetTargetStatus_AudioPreviewing() { return GetTargetStatus_AudioPreviewing(); }

        // VD test interface
        internal List<ColorParameters> SupportedColors { get => new List<ColorParameters> { ColorParameters.Brightness, ColorParameters.Contrast, ColorParameters.Saturation }; }
        /// <summary>
        /// Text overlays are always accepted; the advanced count of 5 matches the five title slots
        /// built by ApplyTextOverlay_SMTSECK and TEXT0 to TEXT4 in the SMTSECS path.
        /// </summary>
        internal bool TxtOSDSupported { get => true; }
        internal byte AdvancedTxtOSDs { get => 5; }
        /// <summary>
        /// Only smtsonvif 2 reports image overlays, and that value is set by a background probe
        /// after InitializeDevice starts, so an early query returns false.
        /// </summary>
        internal bool ImageOSDSupported { get => (smtsonvif == 2 ? true : false); }

        // manage window messages for device events
        private const int WM_DEVICEEVENT = 0x8002;
        /// <summary>
        /// Window handle given to the controller through SetNotify; the constructor hooks WndProc
        /// on the same window, so WM_DEVICEEVENT, a number in the application message range above
        /// 0x8000, arrives there.
        /// </summary>
        private readonly IntPtr Wndhandle;

        // onvif camera status (target status)
        private bool _localstreaming;
        private bool _onlinestreaming;
        private bool _previewing;
        private bool _recording;
        // onvif camera status (current status)
        private bool _audiopreviewing;
        /// <summary>
        /// When true StartFFMPEG passes audio port 0; StartRecord sets it from its argument, and
        /// StartAudioCallback forces it true when the controller reports no running audio.
        /// </summary>
        private bool muteaudioonrec;
        /// <summary>
        /// Latched true by StartingSharedStreams when recording is requested and cleared by
        /// StoppingSharedStreams only once _recording is false, so restarts made for other outputs
        /// keep the record destination.
        /// </summary>
        private bool recordingactive;
        /// <summary>
        /// Guards StartCallback (and baseaudiostreamactive guards StartAudioCallback) so repeated
        /// starts neither re-register callbacks nor pick new ports while ffmpeg still reads the old
        /// ones.
        /// </summary>
        private bool basestreamactive;
        private bool baseaudiostreamactive;

        // OSD
        private Overlays.BasicTxt previoustxtosd;
        /// <summary>
        /// True while an error message overlay is shown; a second error call returns without
        /// resending, and any call without an error message clears it.
        /// </summary>
        private bool erroract;

        /// <summary>
        /// serial is used as the camera's network address and must contain at least one dot, since
        /// the password uses its last two dot-separated parts. handle must belong to a WPF window
        /// so HwndSource.FromHwnd finds it for the hook.
        /// </summary>
        internal VD_Onvif(IntPtr handle, string serial)
        {
            this.address = serial;
            this.username = "admin";
            this.smtsonvif = 0;

            // onvif binding
            this.message = new TextMessageEncodingBindingElement();
            this.transport = new HttpTransportBindingElement();
            this.security = new TransportSecurityBindingElement();
            this.bind = new CustomBinding(new BindingElement[] { this.security, this.message, this.transport });

            _CameraStatus = CameraStatus.Inactive;

            this.Wndhandle = handle;

            // get serial
            string[] split = serial.Split('.');
            // The hash input is a fixed prefix, the last two address parts joined without
            // separator, and a newline; for an address ending in .1.20 the parts "1" and "20" add
            // "120" before the newline.
            string text = "JALVITRA" + split[split.Count() - 2] + split[split.Count() - 1] + "\n";
            using (MD5 hasher = MD5.Create())
            {
                // The MD5 digest becomes 32 lowercase hex digits once the dashes BitConverter
                // inserts are removed.
                text = BitConverter.ToString(hasher.ComputeHash(Encoding.ASCII.GetBytes(text))).ToLower().Replace("-", string.Empty);
            }
            // The password is "Ax" followed by the last 8 of those hex digits, so it is 10
            // characters long.
            this.password = "Ax" + text.Substring(checked(text.Count() - 8), 8);
            // Every character here is ASCII, so the code page behind Encoding.Default does not
            // change the bytes.
            authB64 = Convert.ToBase64String(Encoding.Default.GetBytes(username + ":" + password));

            // configure and assign callbacks
            this.audioCB = delegate (byte[] frame, int size) { AudioCallback(frame, size); };
            // The lambdas discard the int results of the callbacks to fit the void-returning
            // SampleGrabberCB.callback delegate.
            this.videoCB = delegate (byte[] frame, int size) { VideoCallback(frame, size); };
            this.DUALSTREAMPREVIEW = true;
            // Sized to match AudioCallback's guard, which drops frames larger than 8191 bytes
            // before copying.
            this.audioData = new byte[8192];

            // udp
            UdpAudPort = 0;
            UdpMediaPort = 0;
            UdpVidPort = 0;

            // ffmpeg
            this.recordpath = string.Empty;
            this.streampath = string.Empty;

            // device states
            _previewing = false;
            _recording = false;
            _localstreaming = false;
            _onlinestreaming = false;
            _audiopreviewing = false;
            this.muteaudioonrec = false;
            this.recordingactive = false;
            this.basestreamactive = false;
            this.baseaudiostreamactive = false;
            this.erroract = false;

            // Starts as an empty text overlay, so the first basic overlay request is compared
            // against nothing set.
            this.previoustxtosd = new Overlays.BasicTxt();

            // manage window messages
            HwndSource source = HwndSource.FromHwnd(handle);
            // WndProc receives every message of this window but only reacts to WM_DEVICEEVENT.
            source.AddHook(WndProc);
        }

        /// <summary>
        /// Finds the camera's ONVIF port and creates the three SOAP clients; returns false, leaving
        /// the clients unset, when no port answers. Ports 8080 and 80 are probed in parallel with
        /// TCP connects, then port 8000 is asked over HTTP and wins if its reply, even an error
        /// page, contains the ONVIF namespace URL.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private bool InitializeOnvifAPI()
        {
            // SOAP 1.2 without WS-Addressing headers, over HTTP with Basic authentication.
            this.message.MessageVersion = MessageVersion.CreateVersion(EnvelopeVersion.Soap12, AddressingVersion.None);
            this.transport.AuthenticationScheme = AuthenticationSchemes.Basic;

            int onvifport = -1;
            List<int> ports = new List<int>(new int[]
            {
                8080,
                80
            });
            // A port is recorded when its connect attempt does not throw within the 2200 ms wait;
            // refused or unreachable ports throw from Wait and are ignored. Both ports may be
            // probed at once, so Break does not stop a probe already running and either port can
            // end up in onvifport.
            Parallel.ForEach(ports, delegate (int port, ParallelLoopState state)
            {
                try
                {
                    using (TcpClient tcpClient = new TcpClient())
                    {
                        tcpClient.ConnectAsync(this.address, port).Wait(2200);
                        tcpClient.Close();
                    }
                    onvifport = port;
                    state.Break();
                }
                catch (Exception)
                {
                }
            });
            // The body is also read from a WebException's response, so an HTTP error page can
            // still reveal the ONVIF namespace.
            string text = String.Empty;
            try
            {
                WebRequest webRequest = WebRequest.Create("http://" + this.address + ":8000");
                webRequest.Timeout = 2000;
                HttpWebResponse httpWebResponse = (HttpWebResponse)webRequest.GetResponse();
                if (httpWebResponse != null)
                {
                    using (StreamReader streamReader = new StreamReader(httpWebResponse.GetResponseStream()))
                    {
                        text = streamReader.ReadToEnd();
                    }
                }
            }
            catch (WebException ex3)
            {
                HttpWebResponse httpWebResponse2 = (HttpWebResponse)ex3.Response;
                if (httpWebResponse2 != null)
                {
                    using (StreamReader streamReader2 = new StreamReader(httpWebResponse2.GetResponseStream()))
                    {
                        text = streamReader2.ReadToEnd();
                    }
                }
            }
            catch (Exception)
            {
            }
            // Port 8000 replaces any port found above, and the clients then also carry a
            // UsernameToken in the SOAP security header besides HTTP Basic.
            if (text.Contains("http://www.onvif.org"))
            {
                onvifport = 8000;
                this.security.EndpointSupportingTokenParameters.SignedEncrypted.Add(new UserNameSecurityTokenParameters());
            }

            // configure binding
            if (onvifport == -1) { return false; }

            this.endpoint = new EndpointAddress("http://" + this.address + ":" + onvifport.ToString() + "/onvif/device_service");
            // Lets that username token travel over plain HTTP and leaves the security timestamp
            // out of each message.
            this.security.AllowInsecureTransport = true;
            this.security.IncludeTimestamp = false;

            // All three clients share the binding, the device_service address and the same
            // credentials, which feed both the username token and HTTP Basic authentication.
            this.device = new OnvifDevice.DeviceClient(this.bind, this.endpoint);
            this.device.ClientCredentials.UserName.UserName = this.username;
            this.device.ClientCredentials.UserName.Password = this.password;

            this.imaging = new OnvifImaging.ImagingPortClient(this.bind, this.endpoint);
            this.imaging.ClientCredentials.UserName.UserName = this.username;
            this.imaging.ClientCredentials.UserName.Password = this.password;

            this.media = new OnvifMedia.MediaClient(this.bind, this.endpoint);
            this.media.ClientCredentials.UserName.UserName = this.username;
            this.media.ClientCredentials.UserName.Password = this.password;

            return true;
        }

        /// <summary>
        /// Gives the controller its RTSP source. With a profile list it sets onvif, picks the
        /// profile with the widest encoder resolution and asks the media service for that profile's
        /// unicast RTSP URI. A null result, a faulted task, an empty list or any failing call
        /// instead clears onvif, points the controller at a bare RTSP address with the credentials,
        /// and clears DUALSTREAMPREVIEW.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void SetOnvifMediaSource(Task<OnvifMedia.GetProfilesResponse> tProfiles)
        {
            try
            {
                // The timeout branch in InitializeDevice yields a null result; throwing here sends
                // it to the fallback in the catch.
                if (tProfiles.Result == null) { throw new Exception(); }

                this.onvif = true;
                OnvifMedia.Profile[] profiles = tProfiles.Result.Profiles;
                int maxwidth = 0;
                int maxi = 0;
                // Only a strictly wider width replaces the choice, so ties keep the first: widths
                // 640, 1920, 1920, 1280 pick index 1.
                for (int i = 0; i <= profiles.Count() - 1; i++)
                {
                    if (profiles[i].VideoEncoderConfiguration.Resolution.Width > maxwidth)
                    {
                        maxwidth = profiles[i].VideoEncoderConfiguration.Resolution.Width;
                        maxi = i;
                    }
                }
                OnvifMedia.Profile profile = profiles[maxi];

                this.token = profile.token;
                // A blank token, or a blank URI below, returns with onvif still true and no source
                // set on the controller.
                if (string.IsNullOrWhiteSpace(this.token)) { return; }

                OnvifMedia.StreamSetup streamsetup = new OnvifMedia.StreamSetup() { Stream = VideoLibrary.OnvifMedia.StreamType.RTPUnicast };
                OnvifMedia.Transport transport = new OnvifMedia.Transport() { Protocol = VideoLibrary.OnvifMedia.TransportProtocol.RTSP };
                streamsetup.Transport = transport;

                VideoLibrary.OnvifMedia.MediaUri mediauri = media.GetStreamUri(streamsetup, this.token);
                string url = mediauri.Uri.ToString();
                if (string.IsNullOrWhiteSpace(url)) { return; }

                if (!url.Contains("@"))
                {
                    url = url.Replace("rtsp://", "rtsp://" + username + ":" + password + "@");
                }

                this.Controller.SetSource(url);

                return;
            }
            catch (Exception)
            {
                this.onvif = false;

                this.Controller.SetSource("rtsp://" + username + ":" + password + "@" + this.address);

                DUALSTREAMPREVIEW = false;

                return;
            }
        }

        /// <summary>
        /// Probes the camera's getSysConfig action with Basic authentication and a 1 s timeout; if
        /// the reply, an HTTP error body included, contains the given device_mac prefix
        /// (case-insensitive), smtsonvif becomes 2. Any other outcome leaves smtsonvif unchanged.
        /// Runs on a pool thread started by InitializeDevice.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void TestSMTSECK()
        {
            string text = string.Empty;
            try
            {
                WebRequest webRequest = WebRequest.Create("http://" + this.address + "/action/getSysConfig");
                // Named connection groups keep these requests off the pooled connections used by
                // the other request groups.
                webRequest.ConnectionGroupName = "TestSMTSECK";
                webRequest.Headers["Authorization"] = "Basic " + this.authB64;
                webRequest.Timeout = 1000;
                HttpWebResponse httpWebResponse = (HttpWebResponse)webRequest.GetResponse();
                if (httpWebResponse != null)
                {
                    using (StreamReader streamReader = new StreamReader(httpWebResponse.GetResponseStream()))
                    {
                        text = streamReader.ReadToEnd();
                    }
                }
            }
            catch (WebException ex)
            {
                HttpWebResponse httpWebResponse2 = (HttpWebResponse)ex.Response;
                if (httpWebResponse2 != null)
                {
                    using (StreamReader streamReader2 = new StreamReader(httpWebResponse2.GetResponseStream()))
                    {
                        text = streamReader2.ReadToEnd();
                    }
                }
            }
            catch (Exception)
            {
            }
            if (text.IndexOf("\"device_mac\":\"bc-07-18", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                smtsonvif = 2;
            }
        }

        /// <summary>
        /// Same probe pattern as TestSMTSECK against the ETH parameter list; a matching mac prefix
        /// sets smtsonvif to 3. If both probes match, whichever finishes last decides.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void TestSMTSECS()
        {
            string text = string.Empty;
            try
            {
                WebRequest webRequest = WebRequest.Create("http://" + this.address + "/cgi-bin/param.cgi?action=list&group=ETH");
                webRequest.ConnectionGroupName = "TestSMTSECS";
                webRequest.Headers["Authorization"] = "Basic " + authB64;
                webRequest.Timeout = 1000;
                HttpWebResponse httpWebResponse = (HttpWebResponse)webRequest.GetResponse();
                if (httpWebResponse != null)
                {
                    using (StreamReader streamReader = new StreamReader(httpWebResponse.GetResponseStream()))
                    {
                        text = streamReader.ReadToEnd();
                    }
                }
            }
            catch (WebException ex)
            {
                HttpWebResponse httpWebResponse2 = (HttpWebResponse)ex.Response;
                if (httpWebResponse2 != null)
                {
                    using (StreamReader streamReader2 = new StreamReader(httpWebResponse2.GetResponseStream()))
                    {
                        text = streamReader2.ReadToEnd();
                    }
                }
            }
            catch (Exception)
            {
            }
            if (text.IndexOf("mac=e0:3c:5b", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                smtsonvif = 3;
            }
        }

        /// <summary>
        /// Sets the camera clock and then clears text overlays through the path smtsonvif selects
        /// when it runs. It runs on a pool thread from InitializeDevice, so exceptions from the
        /// HTTP paths stay inside that task.
        /// </summary>
        private void SetTime_ClearOSD()
        {
            if (smtsonvif == 2)
            {
                SetTime_SMTSECK();
            }
            else if (smtsonvif == 3)
            {
                SetTime_SMTSECS();
            }
            else
            {
                SetTime_Onvif();
            }
            ClearTextOverlays();
        }

        /// <summary>
        /// Does nothing while Active. Otherwise it replaces any previous controller, finds the
        /// ONVIF port (returning with status unchanged if none), starts the profile query and the
        /// two probes, and creates the controller. It then waits up to 5 s for profiles, sets the
        /// RTSP source, schedules clock and overlay setup and marks the device Active. As async
        /// void, callers regain control at the first await, when Controller exists but has no
        /// source and status is not yet Active, and later exceptions do not reach them.
        /// </summary>
        internal async void InitializeDevice()
        {
            if (_CameraStatus != CameraStatus.Active)
            {
                // CloseDevice acts only when status is not Inactive; Controller is dropped either
                // way so a new one is created below.
                if (Controller != null) { CloseDevice(); Controller = null; }
                if (!InitializeOnvifAPI()) { return; }
                // The profile request starts here and is raced below against a 5 s delay.
                Task<OnvifMedia.GetProfilesResponse> tProfiles = media.GetProfilesAsync();

                // Neither probe is awaited; each sets smtsonvif only when its prefix matches.
                Task.Run(TestSMTSECK);
                Task.Run(TestSMTSECS);

                Controller = new RenvoLor.Onvif();

                // The delay branch continues into a Task<GetProfilesResponse> with a null result,
                // so whichever task wins can be cast back; if the profiles reply comes first, its
                // own task is passed on.
                Task task = await Task.WhenAny(new Task[] { tProfiles, Task.Delay(5000).ContinueWith(t => (OnvifMedia.GetProfilesResponse)null) });
                Task<OnvifMedia.GetProfilesResponse> x = (Task<OnvifMedia.GetProfilesResponse>)task;
                SetOnvifMediaSource(x);

                // Not awaited: the clock and overlay reset run in the background and read
                // smtsonvif whenever they start.
                Task.Run(SetTime_ClearOSD);

                // Active is set even when SetOnvifMediaSource fell back or returned early without
                // a source.
                _CameraStatus = CameraStatus.Active;
            }
        }
        void IVideoDevice.InitializeDevice() { InitializeDevice(); }
        internal Camera.UserSettings GetDefaultSettings()
        {
            return new Camera.UserSettings { Standard = VideoStandard.PAL, Decoder = VideoDecoder.Default, Ratio = VideoRatio.R16_9, Preview = VideoPreview.NA, Quality = VideoQuality.High, Renderer = VideoRenderer.EVR, Channel = 0 };
        }
        Camera.UserSettings IVideoDevice.GetDefaultSettings() { return GetDefaultSettings(); }

        /// <summary>
        /// Applies user settings to the controller and camera and reports back: ch is always 1,
        /// avde always true, and br follows Quality (3072, 6144, 9216 or 12288, in steps of 3072)
        /// or stays unchanged for any other quality. Needs Controller, so InitializeDevice must
        /// have run first.
        /// </summary>
        internal void SetConfig(ref Camera.UserSettings usersettings, ref int br, ref byte ch, ref bool avde)
        {
            ch = 1;

            avde = true;

            // The stream destination comes from the settings here, replacing any value set by
            // SetStreamPath.
            this.streampath = usersettings.Endpoint;

            // renderer
            usersettings.Renderer = VideoModule.VM_Renderer;
            // Renderer and decoder are overwritten with the module-wide choices before mapping, so
            // the caller's ref settings see them too.
            usersettings.Decoder = VideoModule.VM_Decoder;
            switch (usersettings.Renderer)
            {
                case VideoRenderer.VMR7:
                    Controller.SetRendererType(RenvoLor.Onvif.Renderer.Vmr7);
                    break;
                case VideoRenderer.VMR9:
                    Controller.SetRendererType(RenvoLor.Onvif.Renderer.Vmr9);
                    break;
                default:
                    Controller.SetRendererType(RenvoLor.Onvif.Renderer.Evr);
                    break;
            }

            // decoder
            switch (usersettings.Decoder)
            {
                case VideoDecoder.DXVA2_Native:
                    Controller.SetDecoderType(RenvoLor.Onvif.Decoder.DXVA2Native);
                    break;
                case VideoDecoder.DXVA2_Copyback:
                    Controller.SetDecoderType(RenvoLor.Onvif.Decoder.DXVA2Copyback);
                    break;
                case VideoDecoder.Intel_QuickSync:
                    Controller.SetDecoderType(RenvoLor.Onvif.Decoder.IntelQuickSync);
                    break;
                case VideoDecoder.No_Acceleration:
                    Controller.SetDecoderType(RenvoLor.Onvif.Decoder.NoAcceleration);
                    break;
                case VideoDecoder.Broadcom_CrystalHD:
                    Controller.SetDecoderType(RenvoLor.Onvif.Decoder.Broadcom);
                    break;
                default:
                    Controller.SetDecoderType(RenvoLor.Onvif.Decoder.Microsoft);
                    break;
            }

            // framerate
            int framerate = 0;
            // NTSC gives 30 and PAL 25 frames per second; any other standard leaves 0, which is
            // passed on to the camera paths as is.
            switch (usersettings.Standard)
            {
                case VideoStandard.NTSC:
                    framerate = 30;
                    break;
                case VideoStandard.PAL:
                    framerate = 25;
                    break;
            }

            // bitrate
            switch (usersettings.Quality)
            {
                case VideoQuality.Low:
                    br = 3072;
                    break;
                case VideoQuality.Medium:
                    br = 6144;
                    break;
                case VideoQuality.High:
                    br = 9216;
                    break;
                case VideoQuality.VeryHigh:
                    br = 12288;
                    break;
            }

            // Each camera path receives the frame rate and bitrate; SMTSECS also gets an NTSC
            // flag.
            if (smtsonvif == 2)
            {
                SetConfig_SMTSECK(br, framerate);
            }
            else if (smtsonvif == 3)
            {
                SetConfig_SMTSECS(br, framerate, (usersettings.Standard == VideoStandard.NTSC ? true : false));
            }
            else
            {
                SetConfig_Onvif(br, framerate);
            }
        }
        void IVideoDevice.SetConfig(ref Camera.UserSettings usersettings, ref int br, ref byte ch, ref bool avde) { SetConfig(ref usersettings, ref br, ref ch, ref avde); }

        /// <summary>
        /// Fills encoding and recording resolution from the chosen profile's encoder configuration
        /// when onvif is true; otherwise, or on any failure, it reports Unknown. res_prev is always
        /// N/A. validrecording is written only while recording with a record path set: true when
        /// the ffmpeg process exists and has not exited; otherwise the caller's value is left as
        /// is.
        /// </summary>
        internal void GetInfo(ref VideoInputTypes inputtype, ref string res_prev, ref string res_rec, ref bool validrecording)
        {
            try
            {
                if (!onvif) { throw new Exception(); }
                OnvifMedia.VideoEncoderConfiguration videoencoderconfiguration = this.media.GetProfile(token).VideoEncoderConfiguration;
                switch (videoencoderconfiguration.Encoding)
                {
                    case OnvifMedia.VideoEncoding.H264:
                        inputtype = VideoInputTypes.H264;
                        break;
                    // The raw encoding value 3 is mapped to H265.
                    case (OnvifMedia.VideoEncoding)3:
                        // H265
                        inputtype = VideoInputTypes.H265;
                        break;
                    case OnvifMedia.VideoEncoding.JPEG:
                        inputtype = VideoInputTypes.MJPEG;
                        break;
                    case OnvifMedia.VideoEncoding.MPEG4:
                        inputtype = VideoInputTypes.MPEG4;
                        break;
                    default:
                        inputtype = VideoInputTypes.Unknown;
                        break;
                }
                res_prev = "N/A";
                // Resolution is formatted as width x height, e.g. 1920x1080.
                res_rec = videoencoderconfiguration.Resolution.Width.ToString() + "x" + videoencoderconfiguration.Resolution.Height.ToString();
            }
            catch (Exception)
            {
                inputtype = VideoInputTypes.Unknown;
                res_prev = "N/A";
                res_rec = "Unknown";
            }

            if ((GetCurrentStatus_Recording()) && !string.IsNullOrWhiteSpace(recordpath))
            {
                validrecording = ((Ffmpeg != null) && (!Ffmpeg.HasExited));
            }
        }
        void IVideoDevice.GetInfo(ref VideoInputTypes inputtype, ref string res_prev, ref string res_rec, ref bool validrecording) { GetInfo(ref inputtype, ref res_prev, ref res_rec, ref validrecording); }

        /// <summary>
        /// Runs only when status is not Inactive: stops the controller stream, clears all five
        /// target flags plus recordingactive and basestreamactive, stops ffmpeg and closes the
        /// ONVIF clients, ignoring failures. Only Active becomes Inactive, so a Lost camera stays
        /// Lost for callers to see. Controller is kept; InitializeDevice replaces it.
        /// </summary>
        internal void CloseDevice()
        {
            if (_CameraStatus != CameraStatus.Inactive)
            {
                // stop stream
                try
                {
                    Controller.StopStream();
                }
                catch (Exception)
                {
                }

                // set status
                this._previewing = false;
                this._recording = false;
                this._localstreaming = false;
                this._onlinestreaming = false;
                this._audiopreviewing = false;
                this.recordingactive = false;
                this.basestreamactive = false;

                // stop ffmpeg
                StopFFMPEG();

                // dispose onvif clients
                try
                {
                    if (this.device != null) { this.device.Close(); }
                    if (this.imaging != null) { this.imaging.Close(); }
                    if (this.media != null) { this.media.Close(); }
                }
                catch (Exception)
                {
                }

                // update camera status
                if (_CameraStatus == CameraStatus.Active) { _CameraStatus = CameraStatus.Inactive; }
            }
        }
        void IVideoDevice.CloseDevice() { CloseDevice(); }

        /// <summary>
        /// Sends the ONVIF SystemReboot request; any failure, including a client that was never
        /// created, is ignored.
        /// </summary>
        internal void RebootDevice()
        {
            try
            {
                device.SystemReboot();
            }
            catch (Exception)
            {
            }
        }
        void IVideoDevice.RebootDevice() { RebootDevice(); }
        /// <summary>
        /// Reports success without contacting the camera.
        /// </summary>
        internal bool FirmwareUpdate() { return true; }
        bool IVideoDevice.FirmwareUpdate() { return FirmwareUpdate(); }

        /// <summary>
        /// Requires Controller; repaints into the given window handle, then resizes the preview to
        /// rect.
        /// </summary>
        internal void RedrawPreview(IntPtr handle, Rectangle rect)
        {
            Controller.RepaintPreview(handle);
            Controller.ResizePreview(rect);
        }
        void IVideoDevice.RedrawPreview(IntPtr handle, Rectangle rect) { RedrawPreview(handle, rect); }

        /// <summary>
        /// Appends a timestamp pattern and the device name to path without adding a separator, e.g.
        /// path C:\rec\ and name Cam1 give C:\rec\%Y-%m-%dT%Hh%Mm%Ss-Cam1.ts. The % fields stay
        /// unexpanded here and reach SerializeFFMPEGArguments as part of the destination.
        /// DeviceName is read now, so it must be set first.
        /// </summary>
        internal void SetRecordPath(ref string path)
        {
            recordpath = path + "%Y-%m-%dT%Hh%Mm%Ss-" + DeviceName + ".ts";
        }
        void IVideoDevice.SetRecordPath(ref string path) { SetRecordPath(ref path); }

        /// <summary>
        /// A later SetConfig overwrites this with usersettings.Endpoint.
        /// </summary>
        internal void SetStreamPath(ref string path)
        {
            streampath = path;
        }
        void IVideoDevice.SetStreamPath(ref string path) { SetStreamPath(ref path); }

        // ONVIF cameras
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void StartCallback()
        {
            // Runs once per stream session: registers the video callback, learns a free port by
            // letting a throwaway UdpClient take an ephemeral local port, and opens the unbound
            // socket VideoCallback sends from. The throwaway client releases the port when
            // disposed, and the port goes to ffmpeg's arguments as UdpVidPort.
            if (!basestreamactive)
            {
                // video callback
                this.Controller.RegisterCallback(videoCB);

                // video stream
                using (UdpClient udpClient = new UdpClient("127.0.0.1", 0))
                {
                    this.udpVidEndp = (IPEndPoint)udpClient.Client.LocalEndPoint;
                    UdpVidPort = this.udpVidEndp.Port;
                }
                // VideoCallback sends nothing while this socket is null.
                this.udpVidSock = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);

                this.basestreamactive = true;
            }
        }
        /// <summary>
        /// Closes the video socket, unregisters the callback by passing null and lets StartCallback
        /// run again.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void StopCallback()
        {
            if (this.udpVidSock != null) { this.udpVidSock.Close(); }
            this.Controller.RegisterCallback(null);
            this.basestreamactive = false;
        }
        /// <summary>
        /// Like StartCallback but for audio. It first asks the controller for the sample rate: a
        /// NotRunning result means no audio, so it sets muteaudioonrec and returns without
        /// registering. baseaudiostreamactive then stays false, so a later call tries again.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void StartAudioCallback()
        {
            if (!baseaudiostreamactive)
            {
                // check and start if audio available
                int ats = 0;
                if (Controller.GetAudioSamplerate(ref ats) == (int)RenvoLor.Onvif.ErrorType.NotRunning)
                {
                    this.muteaudioonrec = true;
                    return;
                }

                // audio callback
                this.Controller.RegisterAudioCallback(this.audioCB);

                // udp audio
                using (UdpClient udpClient = new UdpClient("127.0.0.1", 0))
                {
                    this.udpAudEndp = (IPEndPoint)udpClient.Client.LocalEndPoint;
                    UdpAudPort = this.udpAudEndp.Port;
                }
                this.udpAudSock = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);

                this.baseaudiostreamactive = true;
            }
        }
        /// <summary>
        /// Closes the audio socket, unregisters the audio callback and lets StartAudioCallback run
        /// again.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void StopAudioCallback()
        {
            if (this.udpAudSock != null) { this.udpAudSock.Close(); }
            this.Controller.RegisterAudioCallback(null);
            this.baseaudiostreamactive = false;
        }

        /// <summary>
        /// Brings the controller and ffmpeg in line with the target flags. The controller preview
        /// is started; Running counts as success, and any other failure marks the camera Lost and
        /// closes it. If recording, local or online streaming is wanted, a running ffmpeg is
        /// stopped, callbacks and UDP ports are ensured, and a new ffmpeg is launched with every
        /// current destination. forcerecord is true only when called from StartRecord.
        /// </summary>
        private void StartingSharedStreams(bool forcerecord)
        {
            // start preview on onvif devices
            int return_startpreview = Controller.StartPreview();
            if (return_startpreview != (int)RenvoLor.Onvif.ErrorType.Success)
            {
                if (return_startpreview != (int)RenvoLor.Onvif.ErrorType.Running) { _CameraStatus = CameraStatus.Lost; CloseDevice(); return; }
            }
            // Registers the window and message the controller uses for device events, handled in
            // WndProc.
            Controller.SetNotify(this.Wndhandle, WM_DEVICEEVENT);

            // recordings
            if (forcerecord | (_recording & (!recordingactive)))
            {
                // Recording becomes active when forced or when it is wanted but not yet active;
                // once set, only StoppingSharedStreams clears it.
                recordingactive = true;
            }

            // streaming
            if ((recordingactive) | (_localstreaming) | (_onlinestreaming))
            {
                // stop if running
                if ((Ffmpeg != null) && (!Ffmpeg.HasExited)) { StopFFMPEG(); }

                // video callback
                StartCallback();

                // audio callback
                StartAudioCallback();

                // local udp address
                string udpFinalEndpoint = "";

                // udp media/video
                if (_localstreaming)
                {
                    // A free port is found with a throwaway client, then a listening UdpClient is
                    // bound to it, and the matching loopback udp endpoint is passed as an extra
                    // ffmpeg destination; with local streaming off, the empty string tells
                    // StartFFMPEG to add none.
                    using (UdpClient udpClient2 = new UdpClient("127.0.0.1", 0))
                    {
                        UdpMediaPort = ((IPEndPoint)udpClient2.Client.LocalEndPoint).Port;
                    }
                    udpFinalEndpoint = "udp://127.0.0.1:" + UdpMediaPort.ToString();
                    this.udpMediaCli = new UdpClient(UdpMediaPort);
                    // A 4194303-byte receive buffer lets datagrams queue between GetVideoData
                    // polls.
                    this.udpMediaCli.Client.ReceiveBufferSize = 4194303;
                    this.udpMediaEndp = new IPEndPoint(IPAddress.Any, UdpMediaPort);
                }

                // start ffmpeg with udp endpoint
                StartFFMPEG(recordingactive, _onlinestreaming, udpFinalEndpoint);
            }
        }
        /// <summary>
        /// Called after a Stop method has cleared its target flag: tears everything down (ffmpeg,
        /// local receiver, both callbacks) and restarts with whatever targets remain. Example:
        /// while recording and streaming online, StopStreamOnline clears _onlinestreaming;
        /// recordingactive stays true because _recording is still set, so ffmpeg is relaunched with
        /// the record destination only. With no targets left, the restart just calls the
        /// controller's StartPreview and launches nothing.
        /// </summary>
        private void StoppingSharedStreams()
        {
            if ((Ffmpeg != null) && (!Ffmpeg.HasExited)) { StopFFMPEG(); }

            if (this.udpMediaCli != null)
            {
                this.udpMediaCli.Close();
                this.udpMediaCli.Dispose();
            }
            // GetVideoData must not run again until local streaming restarts, since this receiver
            // and its endpoint are gone.
            this.udpMediaEndp = null;

            StopCallback();
            StopAudioCallback();

            // Recording stays active only while it is still wanted; this must happen before the
            // restart below, which reads recordingactive.
            if ((recordingactive) && (!_recording)) { recordingactive = false; }

            StartingSharedStreams(false);
        }

        /// <summary>
        /// Starts the controller preview with the same error handling as StartingSharedStreams,
        /// registers the device-event message, starts audio capture and marks preview as wanted.
        /// </summary>
        internal void StartPreview()
        {
            // start preview on onvif devices
            int return_startpreview = Controller.StartPreview();
            if (return_startpreview != (int)RenvoLor.Onvif.ErrorType.Success)
            {
                if (return_startpreview != (int)RenvoLor.Onvif.ErrorType.Running) { _CameraStatus = CameraStatus.Lost; CloseDevice(); return; }
            }
            Controller.SetNotify(this.Wndhandle, WM_DEVICEEVENT);

            this.StartAudioCallback();

            this._previewing = true;
            // Volume starts at -100, the value StopAudioPreview also uses; StartAudioPreview
            // raises it to 0.
            this.Controller.SetAudioVolume(-100);

            // The repaint is given a zero handle; RedrawPreview is the method that passes a real
            // window handle.
            Controller.RepaintPreview(new IntPtr());
        }
        void IVideoDevice.StartPreview() { StartPreview(); }

        /// <summary>
        /// Clears only the preview target; audio capture and the controller stream stop only when
        /// no recording or streaming still needs them.
        /// </summary>
        internal void StopPreview()
        {
            this._previewing = false;
            if ((!(_recording | _localstreaming | _onlinestreaming)))
            {
                StopAudioCallback();
                this.Controller.StopStream();
            }
        }
        void IVideoDevice.StopPreview() { StopPreview(); }

        internal void StartRecord(bool muteaudio = false)
        {
            _recording = true;
            // StartAudioCallback may later force this to true when the camera has no running
            // audio.
            muteaudioonrec = muteaudio;
            StartingSharedStreams(true);
        }
        void IVideoDevice.StartRecord(bool muteaudio) { StartRecord(muteaudio); }

        internal void StopRecord()
        {
            // Each Stop method clears its own flag before calling StoppingSharedStreams, which
            // reads the flags to decide what to restart.
            _recording = false;
            StoppingSharedStreams();
        }
        void IVideoDevice.StopRecord() { StopRecord(); }

        internal void StartStreamLocal()
        {
            _localstreaming = true;
            StartingSharedStreams(false);
        }
        void IVideoDevice.StartStreamLocal() { StartStreamLocal(); }

        internal void StopStreamLocal()
        {
            _localstreaming = false;
            StoppingSharedStreams();
        }
        void IVideoDevice.StopStreamLocal() { StopStreamLocal(); }

        internal void StartStreamOnline()
        {
            _onlinestreaming = true;
            StartingSharedStreams(false);
        }
        void IVideoDevice.StartStreamOnline() { StartStreamOnline(); }

        internal void StopStreamOnline()
        {
            _onlinestreaming = false;
            StoppingSharedStreams();
        }
        void IVideoDevice.StopStreamOnline() { StopStreamOnline(); }

        /// <summary>
        /// Launches ffmpeg with up to three destinations, in the order record path, stream path,
        /// local UDP endpoint. It reads video from UdpVidPort and audio from UdpAudPort (0 when
        /// muted) at the controller's sample rate, or 8000 if that query throws. Stdin and stderr
        /// are redirected so StopFFMPEG can send q and stderr lines reach FFMPEGErrorDataReceived.
        /// Any failure is swallowed, which can leave Ffmpeg assigned but not started.
        /// </summary>
        private void StartFFMPEG(bool record, bool stream, string local = "")
        {
            List<string> destinations = new List<string>();

            if (record) { destinations.Add(recordpath); }

            if (stream) { destinations.Add(streampath); }

            // The local endpoint is added only when it is non-null and not blank.
            if (new Func<bool>(() => { if (local == null) { return false; } else { return (!string.IsNullOrWhiteSpace(local)); } }).Invoke()) { destinations.Add(local); }

            int audiorate = 8000;
            try
            {
                Controller.GetAudioSamplerate(ref audiorate);
            }
            catch (Exception)
            {
            }

            try
            {
                this.Ffmpeg = new Process();
                // The executable is looked up under Program Files when VideoModule.VM_IsAdmin is
                // set, otherwise under the roaming application data folder.
                Ffmpeg.StartInfo.FileName = (VideoModule.VM_IsAdmin ? (Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + "\\JALVITRA") : (Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\Jalvitra")) + "\\DrabeTo\\ffmpeg.exe";
                Ffmpeg.StartInfo.UseShellExecute = false;
                Ffmpeg.StartInfo.RedirectStandardInput = true;
                Ffmpeg.StartInfo.RedirectStandardError = true;
                Ffmpeg.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                Ffmpeg.StartInfo.ErrorDialog = false;
                // FileTime is multiplied by 60 before serialization, so 5 becomes 300.
                Ffmpeg.StartInfo.Arguments = Utilities.SerializeFFMPEGArguments(this.UdpVidPort, destinations, this.FileTime * 60, (this.muteaudioonrec ? 0 : this.UdpAudPort), audiorate);
                Ffmpeg.StartInfo.CreateNoWindow = true;
                // Without EnableRaisingEvents, Exited would not fire and FFMPEGExited, attached by
                // the Ffmpeg setter, would never run.
                Ffmpeg.EnableRaisingEvents = true;
                Ffmpeg.ErrorDataReceived += FFMPEGErrorDataReceived;
                Ffmpeg.Start();
                // Asynchronous stderr reading can only begin after Start.
                Ffmpeg.BeginErrorReadLine();
                // The process handle is registered through reflection with a new instance of the
                // type of the entry application's Janitor field, via its AddProcess(IntPtr)
                // method.
                Type janitorType = Assembly.GetEntryAssembly().GetType("DrabeTo.Application").GetField("Janitor").FieldType;
                object janitor = Activator.CreateInstance(janitorType);
                janitorType.GetMethod("AddProcess", new Type[] { typeof(IntPtr) }).Invoke(janitor, new object[] { Ffmpeg.Handle });
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Asks ffmpeg to quit by writing q to its stdin, waits up to 5 s, kills it if it is still
        /// running, then clears Ffmpeg. Errors are swallowed, and Ffmpeg then keeps its old value.
        /// </summary>
        private void StopFFMPEG()
        {
            try
            {
                if (this.Ffmpeg == null) { return; }

                // An exit asked for here is not an unplanned one: FFMPEGExited must not restart the streams.
                Ffmpeg.Exited -= this.FFMPEGExited;
                StreamWriter sw = Ffmpeg.StandardInput;
                sw.WriteLine("q");
                sw.Flush();
                if (!Ffmpeg.WaitForExit(5000))
                {
                    Ffmpeg.Kill();
                }
                this.Ffmpeg = null;
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Echoes each stderr line to the console, prefixed with the device name; the null line
        /// that marks end of output is skipped.
        /// </summary>
        private void FFMPEGErrorDataReceived(object sender, DataReceivedEventArgs e)
        {
            if ((e != null) && (e.Data != null))
            {
                Console.Write("[" + this.DeviceName + "]");
                Console.WriteLine(e.Data);
            }
        }
        /// <summary>
        /// Fires only for exits that StopFFMPEG did not cause, since StopFFMPEG detaches this
        /// handler first. It clears online streaming and rebuilds the remaining outputs through
        /// StopStreamOnline, on whatever thread raises Exited.
        /// </summary>
        private void FFMPEGExited(object sender, EventArgs e)
        {
            this.StopStreamOnline();
        }

        /// <summary>
        /// Asks the controller for an uncompressed frame, saves it to path with dimensions derived
        /// from its size, and returns the file at path as a frozen BitmapImage. When the controller
        /// call does not return 0 nothing is written, and loading relies on whatever already exists
        /// at path.
        /// </summary>
        internal System.Windows.Media.Imaging.BitmapImage TakeSnapshot(ref string path)
        {
            // 4096 x 2160 pixels at 4 bytes each: 35,389,440 bytes, the largest frame this buffer
            // can take.
            int buffsize = 4096 * 2160 * 4;
            byte[] uncompressiondata = new byte[buffsize];
            int length = 0;
            if (this.Controller.TakeSnapshot(ref uncompressiondata, ref length) == 0)
            {
                // Any frame is treated as 4 bytes per pixel and 16:9. For example, 8,294,400 bytes
                // give 2,073,600 pixels, height sqrt(2,073,600 / 1.777…) = 1080 and width 1920.
                length = (int)Math.Round((double)length / 4.0);
                double height = Math.Sqrt(length / (16.0 / 9.0));
                double width = height * (16.0 / 9.0);
                // Height is passed before width, and 4 is the bytes per pixel.
                Utilities.SaveImageUncompressed(ref uncompressiondata, path, (int)Math.Round(height), (int)Math.Round(width), 4, false);
            }

            System.Windows.Media.Imaging.BitmapImage retval = new System.Windows.Media.Imaging.BitmapImage();
            retval.BeginInit();
            // OnLoad reads the whole file during EndInit so the file is not held open,
            // IgnoreImageCache forces a fresh read when the same path was loaded before, and
            // Freeze makes the image usable from other threads.
            retval.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad;
            retval.CreateOptions = System.Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache;
            retval.UriSource = new Uri(path);
            retval.EndInit();
            retval.Freeze();

            return retval;
        }
        System.Windows.Media.Imaging.BitmapImage IVideoDevice.TakeSnapshot(ref string path) { return TakeSnapshot(ref path); }

        /// <summary>
        /// Works only on the generic ONVIF path (onvif true) and with a non-null parameter. It
        /// reads the options and current settings of the first video source, maps the 0–100 value
        /// onto the device's min–max for the chosen parameter with Utilities.Map, and writes the
        /// settings back without asking for persistence. Any failure is ignored.
        /// </summary>
        internal void ApplyColor(ColorParameter clr)
        {
            if (clr != null)
            {
                try
                {
                    if (!onvif) { throw new Exception(); }
                    string token = this.media.GetVideoSources()[0].token;

                    OnvifImaging.ImagingOptions20 imagingoptions = this.imaging.GetOptions(token);
                    OnvifImaging.ImagingSettings20 imagingSettings = this.imaging.GetImagingSettings(token);

                    switch (clr.Type)
                    {
                        case ColorParameters.Brightness:
                            imagingSettings.Brightness = (float)Utilities.Map(clr.Value, 0d, 100d, imagingoptions.Brightness.Min, imagingoptions.Brightness.Max);
                            break;
                        case ColorParameters.Contrast:
                            imagingSettings.Contrast = (float)Utilities.Map(clr.Value, 0d, 100d, imagingoptions.Contrast.Min, imagingoptions.Contrast.Max);
                            break;
                        case ColorParameters.Saturation:
                            imagingSettings.ColorSaturation = (float)Utilities.Map(clr.Value, 0d, 100d, imagingoptions.ColorSaturation.Min, imagingoptions.ColorSaturation.Max);
                            // Saturation also switches the IR cut filter: 0 or less turns it off,
                            // anything higher turns it on.
                            if (clr.Value <= 0)
                            {
                                imagingSettings.IrCutFilter = OnvifImaging.IrCutFilterMode.OFF;
                            }
                            else
                            {
                                imagingSettings.IrCutFilter = OnvifImaging.IrCutFilterMode.ON;
                            }
                            break;
                    }

                    this.imaging.SetImagingSettings(token, imagingSettings, false);

                    return;
                }
                catch (Exception)
                {
                }
            }
        }
        void IVideoDevice.ApplyColor(ColorParameter clr) { ApplyColor(clr); }

        /// <summary>
        /// Writes a raw saturation of 0, not a value mapped through the device range as ApplyColor
        /// does; ignored unless onvif is true.
        /// </summary>
        internal void ApplyBlackAndWhite()
        {
            try
            {
                if (!onvif) { throw new Exception(); }
                string token = this.media.GetVideoSources()[0].token;
                OnvifImaging.ImagingSettings20 imagingSettings = this.imaging.GetImagingSettings(token);
                imagingSettings.ColorSaturation = 0;
                this.imaging.SetImagingSettings(token, imagingSettings, false);
            }
            catch (Exception)
            {
            }
        }
        void IVideoDevice.ApplyBlackAndWhite() { ApplyBlackAndWhite(); }

        /// <summary>
        /// Same dispatch on smtsonvif as SetTime_ClearOSD, with generic ONVIF as the default.
        /// </summary>
        private void ClearTextOverlays()
        {
            if (smtsonvif == 2)
            {
                ClearTextOverlay_SMTSECK();
            }
            else if (smtsonvif == 3)
            {
                ClearTextOverlay_SMTSECS();
            }
            else
            {
                ClearTextOverlay_Onvif();
            }
        }

        internal void ApplyTextOverlay(Overlays overlays, string errormsg = "")
        {
            if (smtsonvif == 2)
            {
                ApplyTextOverlay_SMTSECK(overlays, errormsg);
            }
            else if (smtsonvif == 3)
            {
                ApplyTextOverlay_SMTSECS(overlays, errormsg);
            }
            else
            {
                ApplyTextOverlay_Onvif(overlays, errormsg);
            }
        }
        void IVideoDevice.ApplyTextOverlay(Overlays overlays, string errormsg) { ApplyTextOverlay(overlays, errormsg); }

        internal void ApplyImageOverlay(Overlays.Image imageosd)
        {

        }
        void IVideoDevice.ApplyImageOverlay(Overlays.Image imageosd) { ApplyImageOverlay(imageosd); }

        /// <summary>
        /// Copies the frame into audioData for GetAudioVisualData, then forwards it to the audio
        /// UDP endpoint in chunks of at most 1316 bytes; e.g. 3000 bytes go out as 1316, 1316 and
        /// 368. Frames over 8191 bytes are rejected with -1 before the copy, and a send error
        /// silently drops the rest of that frame.
        /// </summary>
        private int AudioCallback(byte[] frame, int size)
        {
            if (size > 8191) { return -1; }
            this.audioSize = size;
            Buffer.BlockCopy(frame, 0, this.audioData, 0, size);

            if (this.udpAudSock != null)
            {
                int count = 0;
                try
                {
                    while (count < size)
                    {
                        int chunk = Math.Min(checked(size - count), 1316);
                        this.udpAudSock.SendTo(this.audioData, count, chunk, SocketFlags.None, this.udpAudEndp);
                        count = checked(count + chunk);
                    }
                }
                catch (Exception)
                {
                }
            }

            return 0;
        }
        /// <summary>
        /// Sends straight from the controller's buffer without copying, chunked like the audio and
        /// with send errors handled the same way.
        /// </summary>
        private int VideoCallback(byte[] frame, int size)
        {
            if (this.udpVidSock != null)
            {
                int count = 0;
                try
                {
                    while (count < size)
                    {
                        int chunk = Math.Min(checked(size - count), 1316);
                        this.udpVidSock.SendTo(frame, count, chunk, SocketFlags.None, this.udpVidEndp);
                        count = checked(count + chunk);
                    }
                }
                catch (Exception)
                {
                }
            }

            return 0;
        }

        /// <summary>
        /// Generic ONVIF cameras report gain 0, and SetAudioGain does nothing for them.
        /// </summary>
        internal byte GetAudioGain()
        {
            if (smtsonvif == 2)
            {
                return GetAudioGain_SMTSECK();
            }
            else if (smtsonvif == 3)
            {
                return GetAudioGain_SMTSECS();
            }

            return 0;
        }
        byte IVideoDevice.GetAudioGain() { return GetAudioGain(); }
        internal void SetAudioGain(byte value)
        {
            if (smtsonvif == 2)
            {
                SetAudioGain_SMTSECK(value);
            }
            else if (smtsonvif == 3)
            {
                SetAudioGain_SMTSECS(value);
            }
        }
        void IVideoDevice.SetAudioGain(byte value) { SetAudioGain(value); }

        /// <summary>
        /// Points data at the shared audioData array rather than a copy; size is the last frame's
        /// byte count and bytesPerPoint is fixed at 2.
        /// </summary>
        internal void GetAudioVisualData(ref byte bytesPerPoint, ref byte[] data, ref int size)
        {
            bytesPerPoint = 2;
            size = this.audioSize;
            data = this.audioData;
        }
        void IVideoDevice.GetAudioVisualData(ref byte bytesPerPoint, ref byte[] data, ref int size) { GetAudioVisualData(ref bytesPerPoint, ref data, ref size); }

        /// <summary>
        /// Drains queued datagrams from the local-stream receiver into frame while data is
        /// available and more than 1472 bytes of frame remain free; with a 10000-byte frame,
        /// reading continues while size is below 8528. count is left untouched. Requires local
        /// streaming to be running, since only then does udpMediaCli exist.
        /// </summary>
        internal void GetVideoData(ref uint count, ref byte[] frame, ref int size)
        {
            size = 0;
            while ((this.udpMediaCli.Available != 0) & (checked(size + 1472) < frame.Length))
            {
                byte[] recvbuf = this.udpMediaCli.Receive(ref this.udpMediaEndp);
                Buffer.BlockCopy(recvbuf, 0, frame, size, recvbuf.Length);
                size += recvbuf.Length;
            }

            // An empty read is reported as size 1, so this method never returns a size of 0.
            if (size == 0)
            {
                size = 1;
            }
        }
        void IVideoDevice.GetVideoData(ref uint count, ref byte[] frame, ref int size) { GetVideoData(ref count, ref frame, ref size); }

        /// <summary>
        /// Only the volume changes; audio capture itself was started by StartPreview or the shared
        /// streams.
        /// </summary>
        internal void StartAudioPreview()
        {
            this._audiopreviewing = true;
            this.Controller.SetAudioVolume(0);
        }
        void IVideoDevice.StartAudioPreview() { StartAudioPreview(); }

        internal void StopAudioPreview()
        {
            this._audiopreviewing = false;
            this.Controller.SetAudioVolume(-100);
        }
        void IVideoDevice.StopAudioPreview() { StopAudioPreview(); }

        /// <summary>
        /// On WM_DEVICEEVENT while Active, asks the controller whether the device is lost; a true
        /// answer or an exception marks the camera Lost, closes it and marks the message handled.
        /// Other messages pass through untouched, and zero is always returned.
        /// </summary>
        private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            switch(msg)
            {
                // check onvif device events
                case WM_DEVICEEVENT:
                    if (_CameraStatus == CameraStatus.Active)
                    {
                        int devicestatus;
                        try
                        {
                            // devicestatus is -1 for lost and 0 otherwise; only zero versus
                            // non-zero matters below.
                            devicestatus = -(this.Controller.DeviceLost() ? 1 : 0);
                        }
                        catch (Exception)
                        {
                            devicestatus = -1;
                        }
                        if (devicestatus != 0)
                        {
                            _CameraStatus = CameraStatus.Lost;
                            CloseDevice();
                            handled = true;
                        }
                    }
                    break;
            }

            return IntPtr.Zero;
        }

        /// <summary>
        /// Posts the current time as seconds since the Unix epoch, computed from the local clock
        /// and including whatever fractional digits TotalSeconds.ToString() gives, with NTP
        /// disabled. The response is requested but not awaited, so the reply and late errors are
        /// ignored; errors while opening or writing the request stream throw to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void SetTime_SMTSECK()
        {
            byte[] bytes = Encoding.ASCII.GetBytes("{\"CurTime\":" + DateTime.Now.Subtract(new DateTime(1970, 1, 1)).TotalSeconds.ToString() + ",\"ntp_enable\":0}");
            WebRequest request = WebRequest.Create("http://" + this.address + "/action/setTime");
            request.ConnectionGroupName = "SetTime";
            request.ContentLength = (long)bytes.Length;
            request.ContentType = "application/json";
            request.Method = "POST";
            request.Timeout = 2000;
            Stream requestStream = request.GetRequestStream();
            requestStream.Write(bytes, 0, bytes.Length);
            requestStream.Close();
            request.GetResponseAsync();
        }

        /// <summary>
        /// Three steps against the camera's JSON actions: a fire-and-forget audio encoder setup, a
        /// synchronous read of the channel 0 video encoder configuration, and a fire-and-forget
        /// write of the new encoder settings. Errors in the synchronous steps throw to SetConfig.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void SetConfig_SMTSECK(int bitrate, int framerate)
        {
            // audio
            byte[] bytes = Encoding.ASCII.GetBytes("{\"enable\":1,\"line_in\":0,\"volume_out\":15,\"encode_type\":7,\"echo_cancellation\":0}");
            WebRequest webRequest = WebRequest.Create("http://" + this.address + "/action/setAencConf");
            webRequest.ContentLength = (long)bytes.Length;
            webRequest.ContentType = "application/json";
            webRequest.Method = "POST";
            webRequest.Timeout = 2000;
            Stream requestStream = webRequest.GetRequestStream();
            requestStream.Write(bytes, 0, bytes.Length);
            requestStream.Close();
            webRequest.GetResponseAsync();

            // video
            bytes = Encoding.ASCII.GetBytes("{\"channel\":0}");
            webRequest = WebRequest.Create("http://" + this.address + "/action/getVencConf");
            webRequest.ContentLength = (long)bytes.Length;
            webRequest.ContentType = "application/json";
            webRequest.Method = "POST";
            webRequest.Timeout = 2000;
            requestStream = webRequest.GetRequestStream();
            requestStream.Write(bytes, 0, bytes.Length);
            requestStream.Close();
            string text = string.Empty;
            HttpWebResponse httpWebResponse = (HttpWebResponse)webRequest.GetResponse();
            if (httpWebResponse != null)
            {
                using (StreamReader streamReader = new StreamReader(httpWebResponse.GetResponseStream()))
                {
                    text = streamReader.ReadToEnd();
                }
            }

            // test framerate
            int fr;
            // If the camera reports 50 fps or more, the requested rate is doubled: PAL 25 becomes
            // 50, NTSC 30 becomes 60; a missing field parses to 0 and keeps the rate.
            int.TryParse(Regex.Match(text, "\"frame_rate\":([0-9]+)", RegexOptions.Multiline).Groups[1].Value, out fr);
            if (fr >= 50)
            {
                framerate = checked(framerate * 2);
            }

            // get maximum resolution available
            int maxwidth = 0;
            int maxheight = 0;
            // Sizes are walked in reply order, and the first width of 3840, 3200, 2560 or 1920
            // stops the loop with its height; without such a width the last listed size is kept,
            // and with no sizes both stay 0.
            MatchCollection matches = Regex.Matches(text, "{\"width\":([0-9]+),\"height\":([0-9]+)},*", RegexOptions.Multiline);
            foreach (Match match in matches)
            {
                int.TryParse(match.Groups[1].Value, out maxwidth);
                int.TryParse(match.Groups[2].Value, out maxheight);
                if ((maxwidth == 3840) | (maxwidth == 3200) | (maxwidth == 2560) | (maxwidth == 1920)) { break; }
            }

            // apply
            bytes = Encoding.ASCII.GetBytes("{\"rc_mode\":0,\"channel\":0,\"frame_rate\":" + framerate.ToString() + ",\"gop\":" + checked(framerate * 2).ToString() + ",\"bitrate\":" + bitrate.ToString() + ",\"encode_type\":1,\"encode_profile\":2,\"pic_width\":" + maxwidth.ToString() + ",\"pic_height\":" + maxheight.ToString() + "}");
            // The body above sets gop to twice the frame rate (25 fps gives 50) along with the
            // chosen size and bitrate.
            WebRequest request = WebRequest.Create("http://" + this.address + "/action/setVencConf");
            request.ConnectionGroupName = "SetConfig";
            request.ContentLength = (long)bytes.Length;
            request.ContentType = "application/json";
            request.Method = "POST";
            request.Timeout = 2000;
            requestStream = request.GetRequestStream();
            requestStream.Write(bytes, 0, bytes.Length);
            requestStream.Close();
            request.GetResponseAsync();
        }

        /// <summary>
        /// Turns off date, time, bitrate and weekday and hides four title entries; the reply is not
        /// awaited.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void ClearTextOverlay_SMTSECK()
        {
            byte[] bytes = Encoding.ASCII.GetBytes("{\"show_date\":0,\"show_bitrate\":0,\"show_time\":0,\"show_week\":0,\"title_list\":[{\"show_title\":0},{\"show_title\":0},{\"show_title\":0},{\"show_title\":0}]}");
            WebRequest webRequest = WebRequest.Create("http://" + this.address + "/action/setOsdConf");
            webRequest.ConnectionGroupName = "ClearTextOverlay";
            webRequest.ContentLength = (long)bytes.Length;
            webRequest.ContentType = "application/json";
            webRequest.Method = "POST";
            webRequest.Timeout = 2000;
            Stream requestStream = webRequest.GetRequestStream();
            requestStream.Write(bytes, 0, bytes.Length);
            requestStream.Close();
            webRequest.GetResponseAsync();
        }
        /// <summary>
        /// Builds one setOsdConf body with five title slots and an optional date and time block. An
        /// error message takes slot 0 at y 24 and skips both overlay branches; a repeated error
        /// returns at once. Advanced mode places each item by its offsets and position bits, and
        /// basic mode stacks enabled lines at x 16. The body is sent only when overlays is non-null
        /// and, in the overlay branches, only when something changed.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void ApplyTextOverlay_SMTSECK(Overlays overlays, string errormsg)
        {
            int showdate = 0;
            int dateformat = 0;
            int basex = 0;
            int basey = 0;
            // A single space counts as blank, so an unused slot is sent with show_title 0.
            string[] txt = { " ", " ", " ", " ", " " };
            int[] xpos = new int[5];
            int[] ypos = new int[5];

            if (!string.IsNullOrWhiteSpace(errormsg))
            {
                if (this.erroract) { return; }
                txt[0] = errormsg;
                ypos[0] = 24;
                this.erroract = true;
            }
            else
            {
                this.erroract = false;
            }

            if (overlays != null)
            {
                if (overlays.AdvancedTxtOSDEnabled && !this.erroract)
                {
                    // Resetting the saved basic overlay makes the next basic-mode call resend even
                    // unchanged text.
                    previoustxtosd = new Overlays.BasicTxt();
                    bool modified = false;
                    for (int i = 0; i <= overlays.AdvancedTxtOSD.Count - 1; i++)
                    {
                        if (overlays.AdvancedTxtOSD[i].Modified) { modified = true; }
                        // Modified flags are cleared as they are read, so a next call without new
                        // edits returns early.
                        overlays.AdvancedTxtOSD[i].ChangeStatus(false);
                        // Text width is estimated at 16 px per character, x is scaled over 704
                        // minus that width and y over 552. Position bit 0 measures x from the
                        // right and bit 1 measures y from the bottom. E.g. 4 characters (64 px),
                        // XOffset 25 and Position 1 give x = 75 × 640 / 100 = 480, and YOffset 10
                        // gives y = 10 × 552 / 100 ≈ 55.
                        int width = checked(overlays.AdvancedTxtOSD[i].Text.Length * 16);
                        int x = checked((int)Math.Round((double)checked(((overlays.AdvancedTxtOSD[i].Position & 1) != 0) ? checked(100 - overlays.AdvancedTxtOSD[i].XOffset) : overlays.AdvancedTxtOSD[i].XOffset) * checked(704 - width) / 100.0));
                        int y = checked((int)Math.Round((double)checked(((overlays.AdvancedTxtOSD[i].Position & 2) != 0) ? checked(100 - overlays.AdvancedTxtOSD[i].YOffset) : overlays.AdvancedTxtOSD[i].YOffset) * 552 / 100.0));
                        // The first date item sets date_format to 2 when the module date format
                        // starts with dd, 1 when it starts with MM, else 0; later date items only
                        // move the date position.
                        if (overlays.AdvancedTxtOSD[i].Type == VideoOSDType.OSD_Date)
                        {
                            if (showdate == 0)
                            {
                                if (VideoModule.VM_DateFormat.StartsWith("dd")) { dateformat += 2; }
                                if (VideoModule.VM_DateFormat.StartsWith("MM")) { dateformat++; }
                            }
                            showdate = 1;
                            basex = x;
                            basey = y;
                        }
                        else
                        {
                            // Other items go into the slot matching their own list index, so slot
                            // order follows the advanced list.
                            txt[i] = overlays.AdvancedTxtOSD[i].Text;
                            xpos[i] = x;
                            ypos[i] = y;
                        }
                    }
                    // Nothing is sent when no item was modified.
                    if (!modified) { return; }
                }
                else if(!this.erroract)
                {
                    // Basic mode sends only when TxtOSD differs from the last overlay sent.
                    if ((overlays.TxtOSD == null) || (overlays.TxtOSD.Equals(this.previoustxtosd))) { return; }

                    int i = 0;
                    int j = 0;
                    // With the date on, it sits at 16,20 and text lines begin one row lower. Each
                    // enabled line takes the next slot (j) and the next 20 px row (i): date,
                    // company and diver text give date at y 20, company at 40 and diver at 60.
                    if (overlays.TxtOSD.DateTextEnabled)
                    {
                        if (VideoModule.VM_DateFormat.StartsWith("dd")) { dateformat += 2; }
                        if (VideoModule.VM_DateFormat.StartsWith("MM")) { dateformat++; }
                        showdate = 1;
                        basex = 16;
                        basey = 20;
                        i++;
                    }
                    if (overlays.TxtOSD.CompanyTextEnabled)
                    {
                        txt[j] = overlays.TxtOSD.CompanyText;
                        xpos[j] = 16;
                        ypos[j] = checked(checked(i * 20) + 20);
                        i++;
                        j++;
                    }
                    if (overlays.TxtOSD.DiverTextEnabled)
                    {
                        txt[j] = overlays.TxtOSD.DiverText;
                        xpos[j] = 16;
                        ypos[j] = checked(checked(i * 20) + 20);
                        i++;
                        j++;
                    }
                    // Both sensor values share one line, joined with a comma and a space.
                    if (overlays.TxtOSD.Sensor1ValEnabled | overlays.TxtOSD.Sensor2ValEnabled)
                    {
                        List<string> values = new List<string>();
                        if (overlays.TxtOSD.Sensor1ValEnabled) { values.Add(overlays.TxtOSD.Sensor1Val); }
                        if (overlays.TxtOSD.Sensor2ValEnabled) { values.Add(overlays.TxtOSD.Sensor2Val); }
                        txt[j] = String.Join(", ", values);
                        xpos[j] = 16;
                        ypos[j] = checked(checked(i * 20) + 20);
                        i++;
                        j++;
                    }
                    if (overlays.TxtOSD.GasValEnabled)
                    {
                        txt[j] = overlays.TxtOSD.GasVal;
                        xpos[j] = 16;
                        ypos[j] = checked(checked(i * 20) + 20);
                        i++;
                        j++;
                    }
                    if (overlays.TxtOSD.PositionTextEnabled)
                    {
                        txt[j] = overlays.TxtOSD.PositionText;
                        xpos[j] = 16;
                        ypos[j] = checked(checked(i * 20) + 20);
                        i++;
                        j++;
                    }
                    if (overlays.TxtOSD.ThicknessValEnabled)
                    {
                        txt[j] = overlays.TxtOSD.ThicknessVal;
                        xpos[j] = 16;
                        ypos[j] = checked(checked(i * 20) + 20);
                        i++;
                        j++;
                    }
                    if (!string.IsNullOrEmpty(overlays.TxtOSD.CustomText))
                    {
                        txt[j] = overlays.TxtOSD.CustomText;
                        xpos[j] = 16;
                        ypos[j] = checked(checked(i * 20) + 20);
                        i++;
                        j++;
                    }
                    // Saved after building but before sending, so an unchanged repeat returns
                    // early even if this post fails.
                    this.previoustxtosd = overlays.TxtOSD.Clone();
                }
                string otxt = "";
                for (int k = 0; k <= 4; k++)
                {
                    // All five entries are sent every time, blank ones with show_title 0, so slots
                    // not filled now are hidden.
                    otxt = otxt + "{\"show_title\":" + (string.IsNullOrWhiteSpace(txt[k]) ? "0" : "1") + ",\"title\":\"" + txt[k] + "\",\"title_pos_x\":" + xpos[k].ToString() + ",\"title_pos_y\":" + ypos[k].ToString() + "}";
                    if (k != 4)
                    {
                        otxt += ",";
                    }
                }
                // show_time follows show_date, so date and time appear or disappear together.
                byte[] bytes = Encoding.ASCII.GetBytes("{\"show_date\":" + showdate.ToString() + ",\"show_bitrate\":0,\"show_time\":" + showdate.ToString() + ",\"show_week\":0,\"date_format\":" + dateformat.ToString() + ",\"title_list\":[" + otxt + "],\"date_pos_x\":" + basex.ToString() + ",\"date_pos_y\":" + basey.ToString() + ",\"font_size\":1,\"osd_color\":0}");
                WebRequest webRequest = WebRequest.Create("http://" + this.address + "/action/setOsdConf");
                // A new connection group for each post keeps overlay requests from sharing one
                // pooled connection.
                webRequest.ConnectionGroupName = Guid.NewGuid().ToString();
                webRequest.ContentLength = (long)bytes.Length;
                webRequest.ContentType = "application/json";
                webRequest.Method = "POST";
                webRequest.Timeout = 2000;
                Stream requestStream = webRequest.GetRequestStream();
                requestStream.Write(bytes, 0, bytes.Length);
                requestStream.Close();
                webRequest.GetResponseAsync();
            }
        }

        /// <summary>
        /// Reads volume_in from getAencConf synchronously and maps its 0–15 scale onto 0–255
        /// through Utilities.Map. A failed request or a missing field throws to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private byte GetAudioGain_SMTSECK()
        {
            WebRequest webRequest = WebRequest.Create("http://" + this.address + "/action/getAencConf");
            webRequest.ConnectionGroupName = "GetAudioGain";
            webRequest.Timeout = 1000;
            string text = string.Empty;
            HttpWebResponse httpWebResponse = (HttpWebResponse)webRequest.GetResponse();
            if (httpWebResponse != null)
            {
                using (StreamReader streamReader = new StreamReader(httpWebResponse.GetResponseStream()))
                {
                    text = streamReader.ReadToEnd();
                }
            }
            return checked((byte)Math.Round(Utilities.Map(byte.Parse(Regex.Match(text, "\"volume_in\":([0-9]+)", RegexOptions.Multiline).Groups[1].Value), 0.0, 15.0, 0.0, 255.0)));
        }

        /// <summary>
        /// Maps 0–255 back onto the 0–15 scale, rounds, and posts it without waiting for the reply.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void SetAudioGain_SMTSECK(byte value)
        {
            byte[] bytes = Encoding.ASCII.GetBytes("{\"volume_in\":" + ((int)Math.Round(Utilities.Map(value, 0, 255, 0, 15))).ToString() + "}");
            WebRequest request = WebRequest.Create("http://" + this.address + "/action/setAencConf");
            request.ConnectionGroupName = "SetAudioGain";
            request.ContentLength = (long)bytes.Length;
            request.ContentType = "application/json";
            request.Method = "POST";
            request.Timeout = 2000;
            Stream requestStream = request.GetRequestStream();
            requestStream.Write(bytes, 0, bytes.Length);
            requestStream.Close();
            request.GetResponseAsync();
        }

        /// <summary>
        /// Sends the local time as yyyy-MM-dd/HH:mm:ss with invariant culture in a GET query; the
        /// reply is not awaited.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void SetTime_SMTSECS()
        {
            WebRequest request = WebRequest.Create("http://" + this.address + "/cgi-bin/devInfo.cgi?action=update&group=TIME&TIME.time=" + DateTime.Now.ToString("yyyy-MM-dd/HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture));
            request.ConnectionGroupName = "SetTime";
            request.Headers["Authorization"] = "Basic " + this.authB64;
            request.Timeout = 2000;
            request.GetResponseAsync();
        }

        /// <summary>
        /// Reads the ABILITY group synchronously to choose a resolution code, then sends a
        /// fire-and-forget update for channel 0, stream type 0. The update carries the frame rate,
        /// an I-frame interval of twice the rate, the bitrate, the resolution code and the standard
        /// (1 for NTSC, 0 otherwise). Errors in the synchronous read throw to SetConfig.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void SetConfig_SMTSECS(int bitrate, int framerate, bool ntsc)
        {
            // test maximum resolution available
            WebRequest webRequest = WebRequest.Create("http://" + this.address + "/cgi-bin/devInfo.cgi?action=list&group=ABILITY");
            webRequest.ConnectionGroupName = "SetConfig";
            webRequest.Headers["Authorization"] = "Basic " + this.authB64;
            webRequest.Timeout = 1000;
            string text = string.Empty;
            HttpWebResponse httpWebResponse = (HttpWebResponse)webRequest.GetResponse();
            if (httpWebResponse != null)
            {
                using (StreamReader streamReader = new StreamReader(httpWebResponse.GetResponseStream()))
                {
                    text = streamReader.ReadToEnd();
                }
            }

            int maxres = 0;
            // Lines are split on carriage returns; a line feed left at the start of a line affects
            // neither Contains nor the text after the '='.
            string[] lines = text.Split('\r');
            for (int i = 0; i < lines.Length; i++)
            {
                string line = lines[i];
                if (line.Contains("suppResolution"))
                {
                    // The value runs from just after the first '=' to the first ',' or the line
                    // end and is parsed as an integer bitmask; a failed parse gives 0.
                    int startIndex = checked(line.IndexOf("=") + 1);
                    int count = checked(((line.IndexOf(",") >= 0) ? line.IndexOf(",") : line.Length) - startIndex);
                    int.TryParse(line.Substring(startIndex, count), out maxres);

                    // Bits 18, 22, 14 and 12 are tested in that order, and the first set one
                    // becomes the code: a mask with bits 14 and 22 set gives 1 << 22 = 4194304.
                    // With none set, the raw mask is sent, and a later suppResolution line
                    // overrides an earlier one.
                    byte[] resborders = { 18, 22, 14, 12 };
                    for (int i2 = 0; i2 < resborders.Length; i2++)
                    {
                        byte shift = resborders[i2];
                        if (((maxres >> shift) & 1) != 0)
                        {
                            maxres = 1 << shift;
                            break;
                        }
                    }
                }
            }

            // apply
            webRequest = WebRequest.Create("http://" + this.address + "/cgi-bin/param.cgi?action=update&group=VENC&channel=0&streamType=0&VENC.frameRate=" + framerate.ToString() + "&VENC.iFrameIntv=" + checked(framerate * 2).ToString() + "&VENC.veType=0&VENC.bitRate=" + bitrate.ToString() + "&VENC.bitRateType=1&VENC.resolution=" + maxres.ToString() + "&VENC.standard=" + (ntsc ? "1" : "0"));
            webRequest.ConnectionGroupName = "SetConfig";
            webRequest.Headers["Authorization"] = "Basic " + this.authB64;
            webRequest.Timeout = 2000;
            webRequest.GetResponseAsync();
        }

        /// <summary>
        /// Disables the time, frame, temperature, weekday and zoom displays and TEXT0 to TEXT4; the
        /// reply is not awaited.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void ClearTextOverlay_SMTSECS()
        {
            WebRequest webRequest = WebRequest.Create("http://" + this.address + "/cgi-bin/param.cgi?action=update&group=OSD&OSD.enTime=0&OSD.enFrame=0&OSD.enTemperature=0&OSD.enWeek=0&OSD.enZoom=0&OSD.TEXT0.enable=0&OSD.TEXT1.enable=0&OSD.TEXT2.enable=0&OSD.TEXT3.enable=0&OSD.TEXT4.enable=0");
            webRequest.ConnectionGroupName = "ClearTextOverlay";
            webRequest.Headers["Authorization"] = "Basic " + this.authB64;
            webRequest.Timeout = 2000;
            webRequest.GetResponseAsync();
        }
        /// <summary>
        /// Builds one param.cgi update from two parts: scgi holds the base URL and display
        /// switches, vcgi the per-slot text parameters. They are joined only at the end, so timePos
        /// can be put in front of vcgi. An error message fills TEXT0 at 0,240 and disables the
        /// other slots; unlike the SMTSECK path, overlays in the same call still append their
        /// parameters. Nothing is sent when overlays is null or nothing changed.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void ApplyTextOverlay_SMTSECS(Overlays overlays, string errormsg)
        {
            string scgi = "http://" + this.address + "/cgi-bin/param.cgi?action=update&group=OSD&";
            // Font size and mode are reset to 0 in every request.
            string vcgi = "OSD.fontSize=0&OSD.Mode=0&";

            if (!string.IsNullOrWhiteSpace(errormsg))
            {
                if (this.erroract) { return; }
                scgi += "OSD.enTime=0&OSD.enFrame=0&OSD.enTemperature=0&OSD.enZoom=0&";
                vcgi += "OSD.TEXT0.enable=1&OSD.TEXT0.Cont=" + errormsg + "&OSD.TEXT0.Pos=0,240&OSD.TEXT1.enable=0&OSD.TEXT2.enable=0&OSD.TEXT3.enable=0&OSD.TEXT4.enable=0";
                this.erroract = true;
            }
            else
            {
                this.erroract = false;
            }

            if (overlays != null)
            {
                if (overlays.AdvancedTxtOSDEnabled)
                {
                    // As in the SMTSECK path, clearing the saved basic overlay makes the next
                    // basic-mode call resend.
                    previoustxtosd = new Overlays.BasicTxt();
                    bool modified = false;
                    bool datepresent = false;
                    for (int i = 0; i <= overlays.AdvancedTxtOSD.Count - 1; i++)
                    {
                        if (overlays.AdvancedTxtOSD[i].Modified) { modified = true; }
                        overlays.AdvancedTxtOSD[i].ChangeStatus(false);
                        int width = checked(overlays.AdvancedTxtOSD[i].Text.Length * 16);
                        int x = checked((int)Math.Round((double)checked(((overlays.AdvancedTxtOSD[i].Position & 1) != 0) ? checked(100 - overlays.AdvancedTxtOSD[i].XOffset) : overlays.AdvancedTxtOSD[i].XOffset) * checked(704 - width) / 100.0));
                        int y = checked((int)Math.Round((double)checked(((overlays.AdvancedTxtOSD[i].Position & 2) != 0) ? checked(100 - overlays.AdvancedTxtOSD[i].YOffset) : overlays.AdvancedTxtOSD[i].YOffset) * 552 / 100.0));
                        // Slots are numbered by item index. An Empty item disables its TEXT slot,
                        // the first Date item turns on the time display at its x,y and disables
                        // its own slot, and any other item enables its slot with its text at x,y.
                        if (overlays.AdvancedTxtOSD[i].Type == VideoOSDType.OSD_Empty)
                        {
                            vcgi = vcgi + "OSD.TEXT" + i.ToString() + ".enable=0&";
                        }
                        else if (overlays.AdvancedTxtOSD[i].Type == VideoOSDType.OSD_Date)
                        {
                            if (!datepresent)
                            {
                                int dateformat = 0;
                                if (VideoModule.VM_DateFormat.StartsWith("dd")) { dateformat += 2; }
                                if (VideoModule.VM_DateFormat.StartsWith("MM")) { dateformat++; }
                                scgi += "OSD.enTime=1&";
                                // hourType is 1 when the module time format contains tt, the AM/PM
                                // designator; enWeek is 1 when the date format starts with ddd.
                                vcgi = "OSD.timePos=" + x.ToString() + "," + y.ToString() + "&" + vcgi + "OSD.dateFormat=" + dateformat.ToString() + "&OSD.hourType=" + (VideoModule.VM_TimeFormat.Contains("tt") ? "1" : "0") + "&OSD.enWeek=" + (VideoModule.VM_DateFormat.StartsWith("ddd") ? "1" : "0") + "&OSD.TEXT" + i.ToString() + ".enable=0&";
                            }
                            else
                            {
                                vcgi = vcgi + "OSD.TEXT" + i.ToString() + ".enable=0&";
                            }
                            datepresent = true;
                        }
                        else
                        {
                            vcgi = vcgi + "OSD.TEXT" + i.ToString() + ".enable=1&OSD.TEXT" + i.ToString() + ".Cont=" + overlays.AdvancedTxtOSD[i].Text + "&OSD.TEXT" + i.ToString() + ".Pos=" + x.ToString() + "," + y.ToString() + "&";
                        }
                    }
                    // modified was collected before ChangeStatus cleared the flags; without it the
                    // request is not sent.
                    if (!modified) { return; }
                    // The time display is switched off when no date item is present.
                    if (!datepresent)
                    {
                        scgi += "OSD.enTime=0&";
                    }
                }
                else
                {
                    // Basic mode sends only when TxtOSD differs from the last overlay sent.
                    if ((overlays.TxtOSD == null) || (overlays.TxtOSD.Equals(this.previoustxtosd))) { return; }

                    int i = 0;
                    int j = 0;
                    if (overlays.TxtOSD.DateTextEnabled)
                    {
                        int dateformat = 0;
                        if (VideoModule.VM_DateFormat.StartsWith("dd")) { dateformat += 2; }
                        if (VideoModule.VM_DateFormat.StartsWith("MM")) { dateformat++; }
                        scgi += "OSD.enTime=1&";
                        // The date sits at 16,20 and text lines start at y 40 after it; without
                        // the date they start at y 20 and the time display is turned off.
                        vcgi = "OSD.timePos=16,20&" + vcgi + "OSD.dateFormat=" + dateformat.ToString() + "&OSD.hourType=" + (VideoModule.VM_TimeFormat.Contains("tt") ? "1" : "0") + "&OSD.enWeek=" + (VideoModule.VM_DateFormat.StartsWith("ddd") ? "1" : "0") + "&";
                        i++;
                    }
                    else
                    {
                        scgi += "OSD.enTime=0&";
                    }
                    if (overlays.TxtOSD.CompanyTextEnabled)
                    {
                        vcgi = vcgi + "OSD.TEXT" + j.ToString() + ".enable=1&OSD.TEXT" + j.ToString() + ".Cont=" + overlays.TxtOSD.CompanyText + "&OSD.TEXT" + j.ToString() + ".Pos=16," + checked(checked(i * 20) + 20).ToString() + "&";
                        i++;
                        j++;
                    }
                    if (overlays.TxtOSD.DiverTextEnabled)
                    {
                        vcgi = vcgi + "OSD.TEXT" + j.ToString() + ".enable=1&OSD.TEXT" + j.ToString() + ".Cont=" + overlays.TxtOSD.DiverText + "&OSD.TEXT" + j.ToString() + ".Pos=16," + checked(checked(i * 20) + 20).ToString() + "&";
                        i++;
                        j++;
                    }
                    if (overlays.TxtOSD.Sensor1ValEnabled | overlays.TxtOSD.Sensor2ValEnabled)
                    {
                        List<string> values = new List<string>();
                        if (overlays.TxtOSD.Sensor1ValEnabled) { values.Add(overlays.TxtOSD.Sensor1Val); }
                        if (overlays.TxtOSD.Sensor2ValEnabled) { values.Add(overlays.TxtOSD.Sensor2Val); }
                        vcgi = vcgi + "OSD.TEXT" + j.ToString() + ".enable=1&OSD.TEXT" + j.ToString() + ".Cont=" + String.Join(", ", values) + "&OSD.TEXT" + j.ToString() + ".Pos=16," + checked(checked(i * 20) + 20).ToString() + "&";
                        i++;
                        j++;
                    }
                    if (overlays.TxtOSD.GasValEnabled)
                    {
                        vcgi = vcgi + "OSD.TEXT" + j.ToString() + ".enable=1&OSD.TEXT" + j.ToString() + ".Cont=" + overlays.TxtOSD.GasVal + "&OSD.TEXT" + j.ToString() + ".Pos=16," + checked(checked(i * 20) + 20).ToString() + "&";
                        i++;
                        j++;
                    }
                    if (overlays.TxtOSD.PositionTextEnabled)
                    {
                        vcgi = vcgi + "OSD.TEXT" + j.ToString() + ".enable=1&OSD.TEXT" + j.ToString() + ".Cont=" + overlays.TxtOSD.PositionText + "&OSD.TEXT" + j.ToString() + ".Pos=16," + checked(checked(i * 20) + 20).ToString() + "&";
                        i++;
                        j++;
                    }
                    if (overlays.TxtOSD.ThicknessValEnabled)
                    {
                        vcgi = vcgi + "OSD.TEXT" + j.ToString() + ".enable=1&OSD.TEXT" + j.ToString() + ".Cont=" + overlays.TxtOSD.ThicknessVal + "&OSD.TEXT" + j.ToString() + ".Pos=16," + checked(checked(i * 20) + 20).ToString() + "&";
                        i++;
                        j++;
                    }
                    if (!string.IsNullOrEmpty(overlays.TxtOSD.CustomText))
                    {
                        vcgi = vcgi + "OSD.TEXT" + j.ToString() + ".enable=1&OSD.TEXT" + j.ToString() + ".Cont=" + overlays.TxtOSD.CustomText + "&OSD.TEXT" + j.ToString() + ".Pos=16," + checked(checked(i * 20) + 20).ToString() + "&";
                        i++;
                        j++;
                    }
                    this.previoustxtosd = overlays.TxtOSD.Clone();
                    // Slots after the last used one, up to TEXT3, are disabled; TEXT4 is not
                    // touched here.
                    for (; j < 4; j++)
                    {
                        vcgi = vcgi + "OSD.TEXT" + j.ToString() + ".enable=0&";
                    }
                }
                // The URL keeps the trailing '&' from the last parameter.
                WebRequest webRequest = WebRequest.Create(scgi + vcgi);
                webRequest.ConnectionGroupName = "ApplyTextOverlay";
                webRequest.Headers["Authorization"] = "Basic " + this.authB64;
                webRequest.Timeout = 2000;
                webRequest.GetResponseAsync();
            }
        }

        /// <summary>
        /// Reads the VENC group for channel 0, stream type 0, synchronously and takes
        /// audioInputGain from the last line that mentions it. Its 0–10 scale is mapped onto 0–255
        /// through Utilities.Map. A missing or unparsable value counts as 0, while request failures
        /// throw to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private byte GetAudioGain_SMTSECS()
        {
            WebRequest webRequest = WebRequest.Create("http://" + this.address + "/cgi-bin/param.cgi?action=list&group=VENC&channel=0&streamType=0");
            webRequest.ConnectionGroupName = "GetAudioGain";
            webRequest.Headers["Authorization"] = "Basic " + this.authB64;
            webRequest.Timeout = 1000;
            string text = string.Empty;
            byte range = 0;
            HttpWebResponse httpWebResponse = (HttpWebResponse)webRequest.GetResponse();
            if (httpWebResponse != null)
            {
                using (StreamReader streamReader = new StreamReader(httpWebResponse.GetResponseStream()))
                {
                    text = streamReader.ReadToEnd();
                }
            }
            string[] lines = text.Split('\r');
            for (int i = 0; i < lines.Length; i++)
            {
                string line = lines[i];
                if (line.Contains("audioInputGain"))
                {
                    // byte.TryParse leaves 0 for values above 255 or text that is not a number.
                    byte.TryParse(line.Substring(checked(line.IndexOf("=") + 1)), out range);
                }
            }
            return checked((byte)Math.Round(Utilities.Map(range, 0, 10, 0, 255)));
        }

        /// <summary>
        /// Maps 0–255 onto the 0–10 input scale, rounds, and sets the output gain to 8 in the same
        /// update; the reply is not awaited.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void SetAudioGain_SMTSECS(byte value)
        {
            WebRequest webRequest = WebRequest.Create("http://" + this.address + "/cgi-bin/param.cgi?action=update&group=VENC&channel=0&streamType=0&VENC.audioInputGain=" + ((int)Math.Round(Utilities.Map(value, 0, 255, 0, 10))).ToString() + "&VENC.audioOutputGain=8");
            webRequest.ConnectionGroupName = "SetAudioGain";
            webRequest.Headers["Authorization"] = "Basic " + authB64;
            webRequest.Timeout = 2000;
            webRequest.GetResponseAsync();
        }

        /// <summary>
        /// Sets the camera clock manually to whole seconds: the local time's fields are sent as
        /// they are, labelled with time zone GMT and daylight saving off. Failures are ignored.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void SetTime_Onvif()
        {
            OnvifDevice.TimeZone timeZone = new OnvifDevice.TimeZone();
            timeZone.TZ = "GMT";

            System.DateTime now = System.DateTime.Now;

            OnvifDevice.DateTime dateTime = new OnvifDevice.DateTime();
            OnvifDevice.Date date = new OnvifDevice.Date();
            OnvifDevice.Time time = new OnvifDevice.Time();

            date.Day = now.Day;
            date.Month = now.Month;
            date.Year = now.Year;

            time.Hour = now.Hour;
            time.Minute = now.Minute;
            time.Second = now.Second;

            dateTime.Date = date;
            dateTime.Time = time;

            try
            {
                this.device.SetSystemDateAndTime(OnvifDevice.SetDateTimeType.Manual, false, timeZone, dateTime);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Picks the widest profile the same way SetOnvifMediaSource does. It writes the bitrate,
        /// the frame rate limit and a GOV length of twice the frame rate into that profile's
        /// encoder configuration and asks the camera to persist it. A profile without H264
        /// settings, or any failed call, ends the method without writing.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void SetConfig_Onvif(int bitrate, int framerate)
        {
            try
            {
                OnvifMedia.Profile[] profiles = this.media.GetProfiles();
                int maxwidth = 0;
                int maxi = 0;
                for (int i = 0; i <= profiles.Count() - 1; i++)
                {
                    if (profiles[i].VideoEncoderConfiguration.Resolution.Width > maxwidth)
                    {
                        maxwidth = profiles[i].VideoEncoderConfiguration.Resolution.Width;
                        maxi = i;
                    }
                }
                OnvifMedia.Profile profile = profiles[maxi];

                profile.VideoEncoderConfiguration.RateControl.BitrateLimit = bitrate;
                profile.VideoEncoderConfiguration.RateControl.FrameRateLimit = framerate;
                profile.VideoEncoderConfiguration.H264.GovLength = checked(framerate * 2);

                this.media.SetVideoEncoderConfiguration(profile.VideoEncoderConfiguration, true);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Deletes every OSD attached to the first video source configuration, writing each token
        /// to the console; the first failure stops the remaining deletions.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void ClearTextOverlay_Onvif()
        {
            try
            {
                OnvifMedia.OSDConfiguration[] osdconfigurations = this.media.GetOSDs(this.media.GetVideoSourceConfigurations()[0].token);
                for (int j = 0; j < osdconfigurations.Length; j++)
                {
                    OnvifMedia.OSDConfiguration osdconfiguration = osdconfigurations[j];
                    Console.WriteLine(osdconfiguration.token);
                    XmlElement[] any = null;
                    this.media.DeleteOSD(osdconfiguration.token, ref any);
                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Creates and deletes ONVIF OSD entries under fixed tokens (Error, AdvancedN, Date,
        /// Company, Diver, Sensors, Gas, Position, Thickness, Custom). One OSDConfiguration bound
        /// to the first video source configuration is filled in and reused for every entry. An
        /// error clears all overlays and creates the Error text at 0,0; advanced mode recreates
        /// only modified items; basic mode compares with the last basic overlay, then deletes and
        /// creates the changed entries. Single create or delete failures are ignored, but a failed
        /// configuration lookup here throws to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void ApplyTextOverlay_Onvif(Overlays overlays, string errormsg)
        {
            OnvifMedia.OSDConfiguration osdconfiguration = new OnvifMedia.OSDConfiguration();
            osdconfiguration.VideoSourceConfigurationToken = new OnvifMedia.OSDReference()
            {
                Value = this.media.GetVideoSourceConfigurations()[0].token
            };
            osdconfiguration.Type = OnvifMedia.OSDType.Text;
            osdconfiguration.Position = new OnvifMedia.OSDPosConfiguration()
            {
                Pos = new OnvifMedia.Vector()
            };
            osdconfiguration.TextString = new OnvifMedia.OSDTextConfiguration()
            {
                IsPersistentText = false
            };
            XmlElement[] any;

            if (!string.IsNullOrWhiteSpace(errormsg))
            {
                if (this.erroract) { return; }
                // Clearing goes through ClearTextOverlays, which on this path dispatches to
                // ClearTextOverlay_Onvif.
                ClearTextOverlays();
                osdconfiguration.token = "Error";
                osdconfiguration.Position.Pos.x = 0f;
                osdconfiguration.Position.Pos.y = 0f;
                osdconfiguration.TextString.IsPersistentText = false;
                osdconfiguration.TextString.Type = "Plain";
                osdconfiguration.TextString.FontSize = 16;
                osdconfiguration.TextString.PlainText = errormsg;
                try
                {
                    any = null;
                    this.media.CreateOSD(osdconfiguration, ref any);
                }
                catch (Exception)
                {
                }
                this.erroract = true;
            }
            else
            {
                this.erroract = false;
            }

            if (overlays != null)
            {
                if (overlays.AdvancedTxtOSDEnabled)
                {
                    for (int k = 0; k <= overlays.AdvancedTxtOSD.Count - 1; k++)
                    {
                        if (overlays.AdvancedTxtOSD[k].Modified)
                        {
                            // Tokens are 1-based: the first advanced item uses Advanced1.
                            osdconfiguration.token = "Advanced" + checked(k + 1).ToString();
                            if (overlays.AdvancedTxtOSD[k].Type == VideoOSDType.OSD_Empty)
                            {
                                try
                                {
                                    any = null;
                                    this.media.DeleteOSD(osdconfiguration.token, ref any);
                                }
                                catch (Exception)
                                {
                                }
                            }
                            overlays.AdvancedTxtOSD[k].ChangeStatus(false);
                            // Position 0 to 3 picks the corner; any other value keeps the type set
                            // for an earlier item.
                            switch (overlays.AdvancedTxtOSD[k].Position)
                            {
                                case 0:
                                    osdconfiguration.Position.Type = "UpperLeft";
                                    break;
                                case 1:
                                    osdconfiguration.Position.Type = "UpperRight";
                                    break;
                                case 2:
                                    osdconfiguration.Position.Type = "LowerLeft";
                                    break;
                                case 3:
                                    osdconfiguration.Position.Type = "LowerRight";
                                    break;
                            }
                            // Offsets map as value / 50 + 1: 0 gives 1.0, 25 gives 1.5 and 50
                            // gives 2.0.
                            osdconfiguration.Position.Pos.x = (float)(overlays.AdvancedTxtOSD[k].XOffset / 50.0 + 1.0);
                            osdconfiguration.Position.Pos.y = (float)(overlays.AdvancedTxtOSD[k].YOffset / 50.0 + 1.0);
                            // Date items show MM-dd-yyyy and HH:mm:ss regardless of the module's
                            // date and time formats.
                            if (overlays.AdvancedTxtOSD[k].Type == VideoOSDType.OSD_Date)
                            {
                                osdconfiguration.TextString.Type = "DateAndTime";
                                osdconfiguration.TextString.DateFormat = "MM-dd-yyyy";
                                osdconfiguration.TextString.TimeFormat = "HH:mm:ss";
                            }
                            else
                            {
                                osdconfiguration.TextString.Type = "Plain";
                            }
                            osdconfiguration.TextString.FontSize = overlays.AdvancedTxtOSD[k].Fontsize;
                            osdconfiguration.TextString.PlainText = overlays.AdvancedTxtOSD[k].Text;
                            try
                            {
                                any = null;
                                this.media.CreateOSD(osdconfiguration, ref any);
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
                else
                {
                    if (overlays.TxtOSD != null)
                    {
                        osdconfiguration.Position.Pos.x = 0f;
                        osdconfiguration.TextString.Type = "Plain";
                        osdconfiguration.TextString.FontSize = 16;
                        List<string> deleteosd = new List<string>();
                        List<OnvifMedia.OSDConfiguration> createosd = new List<OnvifMedia.OSDConfiguration>();
                        int padding = 0;
                        // The date entry is queued only when the date was just switched on
                        // compared with the last basic overlay. Other entries are queued when
                        // enabled and their text differs; Operators.CompareString treats null and
                        // empty alike.
                        if ((overlays.TxtOSD.DateTextEnabled & (overlays.TxtOSD.DateTextEnabled != this.previoustxtosd.DateTextEnabled)))
                        {
                            deleteosd.Add("Date");
                            osdconfiguration.token = "Date";
                            // padding counts the queued entries, and y is set to 4 times that
                            // count at the moment each entry is queued.
                            osdconfiguration.Position.Pos.y = (float)checked(4 * padding);
                            osdconfiguration.TextString.Type = "DateAndTime";
                            osdconfiguration.TextString.DateFormat = "MM-dd-yyyy";
                            osdconfiguration.TextString.TimeFormat = "HH:mm:ss";
                            createosd.Add(osdconfiguration);
                            padding++;
                        }
                        if((overlays.TxtOSD.CompanyTextEnabled & (Operators.CompareString(overlays.TxtOSD.CompanyText, this.previoustxtosd.CompanyText, false) != 0)))
                        {
                            deleteosd.Add("Company");
                            osdconfiguration.token = "Company";
                            osdconfiguration.Position.Pos.y = (float)checked(4 * padding);
                            osdconfiguration.TextString.PlainText = overlays.TxtOSD.CompanyText;
                            createosd.Add(osdconfiguration);
                            padding++;
                        }
                        if ((overlays.TxtOSD.DiverTextEnabled & (Operators.CompareString(overlays.TxtOSD.DiverText, this.previoustxtosd.DiverText, false) != 0)))
                        {
                            deleteosd.Add("Diver");
                            osdconfiguration.token = "Diver";
                            osdconfiguration.Position.Pos.y = (float)checked(4 * padding);
                            osdconfiguration.TextString.PlainText = overlays.TxtOSD.DiverText;
                            createosd.Add(osdconfiguration);
                            padding++;
                        }
                        // Sensors are queued when either sensor is enabled and either value
                        // changed, and are shown as one comma-joined line.
                        if ((overlays.TxtOSD.Sensor1ValEnabled | overlays.TxtOSD.Sensor2ValEnabled) & (Operators.CompareString(overlays.TxtOSD.Sensor1Val, this.previoustxtosd.Sensor1Val, false) != 0 | Operators.CompareString(overlays.TxtOSD.Sensor2Val, this.previoustxtosd.Sensor2Val, false) != 0))
                        {
                            deleteosd.Add("Sensors");
                            osdconfiguration.token = "Sensors";
                            osdconfiguration.Position.Pos.y = (float)checked(4 * padding);
                            List<string> values = new List<string>();
                            if (overlays.TxtOSD.Sensor1ValEnabled) { values.Add(overlays.TxtOSD.Sensor1Val); }
                            if (overlays.TxtOSD.Sensor2ValEnabled) { values.Add(overlays.TxtOSD.Sensor2Val); }
                            osdconfiguration.TextString.PlainText = String.Join(", ", values);
                            createosd.Add(osdconfiguration);
                            padding++;
                        }
                        if((overlays.TxtOSD.GasValEnabled & (Operators.CompareString(overlays.TxtOSD.GasVal, this.previoustxtosd.GasVal, false) != 0)))
                        {
                            deleteosd.Add("Gas");
                            osdconfiguration.token = "Gas";
                            osdconfiguration.Position.Pos.y = (float)checked(4 * padding);
                            osdconfiguration.TextString.PlainText = overlays.TxtOSD.GasVal;
                            createosd.Add(osdconfiguration);
                            padding++;
                        }
                        if((overlays.TxtOSD.PositionTextEnabled & (Operators.CompareString(overlays.TxtOSD.PositionText, this.previoustxtosd.PositionText, false) != 0)))
                        {
                            deleteosd.Add("Position");
                            osdconfiguration.token = "Position";
                            osdconfiguration.Position.Pos.y = (float)checked(4 * padding);
                            osdconfiguration.TextString.PlainText = overlays.TxtOSD.PositionText;
                            createosd.Add(osdconfiguration);
                            padding++;
                        }
                        if((overlays.TxtOSD.ThicknessValEnabled & (Operators.CompareString(overlays.TxtOSD.ThicknessVal, this.previoustxtosd.ThicknessVal, false) != 0)))
                        {
                            deleteosd.Add("Thickness");
                            osdconfiguration.token = "Thickness";
                            osdconfiguration.Position.Pos.y = (float)checked(4 * padding);
                            osdconfiguration.TextString.PlainText = overlays.TxtOSD.ThicknessVal;
                            createosd.Add(osdconfiguration);
                            padding++;
                        }
                        if((!string.IsNullOrEmpty(overlays.TxtOSD.CustomText) & (Operators.CompareString(overlays.TxtOSD.CustomText, this.previoustxtosd.CustomText, false) != 0)))
                        {
                            deleteosd.Add("Custom");
                            osdconfiguration.token = "Custom";
                            osdconfiguration.Position.Pos.y = (float)checked(4 * padding);
                            osdconfiguration.TextString.PlainText = overlays.TxtOSD.CustomText;
                            createosd.Add(osdconfiguration);
                            padding++;
                        }
                        // The snapshot is saved before any network call, so failed creates are not
                        // retried on an unchanged repeat.
                        this.previoustxtosd = overlays.TxtOSD.Clone();
                        // Each changed token is deleted before the new entries are created, so an
                        // entry with the same token is replaced rather than duplicated.
                        foreach (string deletetoken in deleteosd)
                        {
                            try
                            {
                                any = null;
                                this.media.DeleteOSD(deletetoken, ref any);
                            }
                            catch (Exception)
                            {
                            }
                        }
                        foreach (OnvifMedia.OSDConfiguration createconfig in createosd)
                        {
                            try
                            {
                                any = null;
                                this.media.CreateOSD(createconfig, ref any);
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
            }
        }
    }
}
