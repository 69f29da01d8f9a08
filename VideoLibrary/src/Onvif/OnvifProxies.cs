// ONVIF service clients for VD_Onvif, written by hand on System.ServiceModel (no WSDL tool here):
// only the operations and the schema members VD_Onvif uses. SOAP 1.2, document/literal, XmlSerializer.
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Serialization;

namespace VideoLibrary
{
    /// <summary>
    /// Schema is the namespace of every data type below. The other three are the operation
    /// namespaces of the three service contracts.
    /// </summary>
    internal static class OnvifNs
    {
        internal const string Schema = "http://www.onvif.org/ver10/schema";
        internal const string Device = "http://www.onvif.org/ver10/device/wsdl";
        internal const string Media = "http://www.onvif.org/ver10/media/wsdl";
        /// <summary>
        /// Imaging operations use the ver20 namespace, but the types they exchange still carry the
        /// ver10 Schema namespace.
        /// </summary>
        internal const string Imaging = "http://www.onvif.org/ver20/imaging/wsdl";
    }
}

namespace VideoLibrary.OnvifDevice
{
    /// <summary>
    /// XmlSerializerFormat makes the service use XmlSerializer for messages, so the XmlType,
    /// XmlElement and XmlAttribute settings below decide the wire form.
    /// </summary>
    [ServiceContract(Namespace = OnvifNs.Device)]
    [XmlSerializerFormat]
    public interface Device
    {
        /// <summary>
        /// ReplyAction "*" accepts a reply with any action. The reply's part is read from an
        /// element named Message.
        /// </summary>
        [OperationContract(Action = OnvifNs.Device + "/SystemReboot", ReplyAction = "*")]
        [return: MessageParameter(Name = "Message")]
        string SystemReboot();

        /// <summary>
        /// Parameter names become element names, which is why they keep their capitals. TimeZone
        /// and DateTime resolve to the classes in this namespace, not the System types.
        /// </summary>
        [OperationContract(Action = OnvifNs.Device + "/SetSystemDateAndTime", ReplyAction = "*")]
        void SetSystemDateAndTime(SetDateTimeType DateTimeType, bool DaylightSavings, TimeZone TimeZone, DateTime UTCDateTime);
    }

    /// <summary>
    /// Each method forwards to the contract channel. The client is one endpoint connection and
    /// should be closed or disposed after use.
    /// </summary>
    public class DeviceClient : ClientBase<Device>, Device
    {
        public DeviceClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress) { }
        public string SystemReboot() => Channel.SystemReboot();
        public void SetSystemDateAndTime(SetDateTimeType DateTimeType, bool DaylightSavings, TimeZone TimeZone, DateTime UTCDateTime)
            => Channel.SetSystemDateAndTime(DateTimeType, DaylightSavings, TimeZone, UTCDateTime);
    }

    /// <summary>
    /// Serialized by member name, so the text sent is Manual or NTP.
    /// </summary>
    [XmlType(Namespace = OnvifNs.Schema)]
    public enum SetDateTimeType { Manual, NTP }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class TimeZone
    {
        public string TZ;
    }

    /// <summary>
    /// Within this namespace this class hides System.DateTime; date arithmetic code must qualify
    /// the System type.
    /// </summary>
    [XmlType(Namespace = OnvifNs.Schema)]
    public class DateTime
    {
        /// <summary>
        /// XmlSerializer writes fields in declaration order, so Time goes out before Date.
        /// </summary>
        public Time Time;
        public Date Date;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class Date
    {
        public int Year;
        public int Month;
        public int Day;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class Time
    {
        public int Hour;
        public int Minute;
        public int Second;
    }
}

namespace VideoLibrary.OnvifMedia
{
    [ServiceContract(Namespace = OnvifNs.Media)]
    [XmlSerializerFormat]
    public interface Media
    {
        /// <summary>
        /// This and GetProfilesAsync share one Action. The service model treats the Task method as
        /// the asynchronous form of the same operation, so both need matching attributes.
        /// </summary>
        [OperationContract(Action = OnvifNs.Media + "/GetProfiles", ReplyAction = "*")]
        GetProfilesResponse GetProfiles(GetProfilesRequest request);

        [OperationContract(Action = OnvifNs.Media + "/GetProfiles", ReplyAction = "*")]
        Task<GetProfilesResponse> GetProfilesAsync(GetProfilesRequest request);

        /// <summary>
        /// The request element is named after the parameter, ProfileToken, and the reply is read
        /// from its Profile element.
        /// </summary>
        [OperationContract(Action = OnvifNs.Media + "/GetProfile", ReplyAction = "*")]
        [return: MessageParameter(Name = "Profile")]
        Profile GetProfile(string ProfileToken);

        [OperationContract(Action = OnvifNs.Media + "/GetStreamUri", ReplyAction = "*")]
        [return: MessageParameter(Name = "MediaUri")]
        MediaUri GetStreamUri(StreamSetup StreamSetup, string ProfileToken);

        /// <summary>
        /// XmlElement on the return makes each array item a VideoSources element directly in the
        /// response, with no wrapping array element.
        /// </summary>
        [OperationContract(Action = OnvifNs.Media + "/GetVideoSources", ReplyAction = "*")]
        [return: XmlElement("VideoSources")]
        VideoSource[] GetVideoSources();

        [OperationContract(Action = OnvifNs.Media + "/GetVideoSourceConfigurations", ReplyAction = "*")]
        [return: XmlElement("Configurations")]
        VideoSourceConfiguration[] GetVideoSourceConfigurations();

        [OperationContract(Action = OnvifNs.Media + "/SetVideoEncoderConfiguration", ReplyAction = "*")]
        void SetVideoEncoderConfiguration(VideoEncoderConfiguration Configuration, bool ForcePersistence);

        [OperationContract(Action = OnvifNs.Media + "/GetOSDs", ReplyAction = "*")]
        [return: XmlElement("OSDs")]
        OSDConfiguration[] GetOSDs(string ConfigurationToken);

        /// <summary>
        /// The ref any array carries extension elements out in the request and back from the reply;
        /// the new token comes from the OSDToken element.
        /// </summary>
        [OperationContract(Action = OnvifNs.Media + "/CreateOSD", ReplyAction = "*")]
        [return: MessageParameter(Name = "OSDToken")]
        string CreateOSD(OSDConfiguration OSD, [XmlAnyElement] ref XmlElement[] any);

        [OperationContract(Action = OnvifNs.Media + "/DeleteOSD", ReplyAction = "*")]
        void DeleteOSD(string OSDToken, [XmlAnyElement] ref XmlElement[] any);
    }

    /// <summary>
    /// No body members, so the request is an empty GetProfiles element in the Media namespace.
    /// </summary>
    [MessageContract(WrapperName = "GetProfiles", WrapperNamespace = OnvifNs.Media, IsWrapped = true)]
    public class GetProfilesRequest { }

    [MessageContract(WrapperName = "GetProfilesResponse", WrapperNamespace = OnvifNs.Media, IsWrapped = true)]
    public class GetProfilesResponse
    {
        /// <summary>
        /// Each profile is a repeated Profiles element directly inside the response wrapper.
        /// </summary>
        [MessageBodyMember(Namespace = OnvifNs.Media, Order = 0)]
        [XmlElement("Profiles")]
        public Profile[] Profiles;
    }

    public class MediaClient : ClientBase<Media>, Media
    {
        public MediaClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress) { }
        public GetProfilesResponse GetProfiles(GetProfilesRequest request) => Channel.GetProfiles(request);
        /// <summary>
        /// These overloads build the empty request; the first unwraps the array for callers.
        /// </summary>
        public Profile[] GetProfiles() => Channel.GetProfiles(new GetProfilesRequest()).Profiles;
        public Task<GetProfilesResponse> GetProfilesAsync(GetProfilesRequest request) => Channel.GetProfilesAsync(request);
        public Task<GetProfilesResponse> GetProfilesAsync() => Channel.GetProfilesAsync(new GetProfilesRequest());
        public Profile GetProfile(string ProfileToken) => Channel.GetProfile(ProfileToken);
        public MediaUri GetStreamUri(StreamSetup StreamSetup, string ProfileToken) => Channel.GetStreamUri(StreamSetup, ProfileToken);
        public VideoSource[] GetVideoSources() => Channel.GetVideoSources();
        public VideoSourceConfiguration[] GetVideoSourceConfigurations() => Channel.GetVideoSourceConfigurations();
        public void SetVideoEncoderConfiguration(VideoEncoderConfiguration Configuration, bool ForcePersistence)
            => Channel.SetVideoEncoderConfiguration(Configuration, ForcePersistence);
        public OSDConfiguration[] GetOSDs(string ConfigurationToken) => Channel.GetOSDs(ConfigurationToken);
        public string CreateOSD(OSDConfiguration OSD, ref XmlElement[] any) => Channel.CreateOSD(OSD, ref any);
        public void DeleteOSD(string OSDToken, ref XmlElement[] any) => Channel.DeleteOSD(OSDToken, ref any);
    }

    /// <summary>
    /// The token attribute is the value that GetProfile and GetStreamUri take as ProfileToken.
    /// </summary>
    [XmlType(Namespace = OnvifNs.Schema)]
    public class Profile
    {
        public string Name;
        public VideoEncoderConfiguration VideoEncoderConfiguration;
        [XmlAttribute] public string token;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public enum VideoEncoding { JPEG, MPEG4, H264 }

    /// <summary>Members in schema order, so a configuration read from the camera can be sent back.</summary>
    [XmlType(Namespace = OnvifNs.Schema)]
    public class VideoEncoderConfiguration
    {
        public string Name;
        public int UseCount;
        public VideoEncoding Encoding;
        public VideoResolution Resolution;
        public float Quality;
        public VideoRateControl RateControl;
        /// <summary>
        /// Kept as raw elements, so their content passes through unchanged on a read-modify-send
        /// cycle without typed classes. The named XmlAnyElement matches only that element.
        /// </summary>
        [XmlAnyElement("MPEG4", Namespace = OnvifNs.Schema)] public XmlElement MPEG4;
        public H264Configuration H264;
        [XmlAnyElement("Multicast", Namespace = OnvifNs.Schema)] public XmlElement Multicast;
        /// <summary>
        /// Kept as text, so the duration string the camera sent goes back as it was read.
        /// </summary>
        public string SessionTimeout;
        /// <summary>
        /// Identifies which configuration SetVideoEncoderConfiguration replaces.
        /// </summary>
        [XmlAttribute] public string token;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class VideoResolution
    {
        public int Width;
        public int Height;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class VideoRateControl
    {
        public int FrameRateLimit;
        public int EncodingInterval;
        public int BitrateLimit;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class H264Configuration
    {
        public int GovLength;
        public string H264Profile;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class StreamSetup
    {
        public StreamType Stream;
        public Transport Transport;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public enum StreamType
    {
        /// <summary>
        /// XmlEnum maps these to the hyphenated names, which are not valid C# identifiers.
        /// </summary>
        [XmlEnum("RTP-Unicast")] RTPUnicast,
        [XmlEnum("RTP-Multicast")] RTPMulticast
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class Transport
    {
        public TransportProtocol Protocol;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public enum TransportProtocol { UDP, TCP, RTSP, HTTP }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class MediaUri
    {
        public string Uri;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class VideoSource
    {
        [XmlAttribute] public string token;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class VideoSourceConfiguration
    {
        [XmlAttribute] public string token;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class OSDConfiguration
    {
        public OSDReference VideoSourceConfigurationToken;
        public OSDType Type;
        public OSDPosConfiguration Position;
        public OSDTextConfiguration TextString;
        [XmlAttribute] public string token;
    }

    /// <summary>
    /// XmlText puts the token as the element's text content instead of in a child element.
    /// </summary>
    [XmlType(Namespace = OnvifNs.Schema)]
    public class OSDReference
    {
        [XmlText] public string Value;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public enum OSDType { Text, Image, Extended }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class OSDPosConfiguration
    {
        public string Type;
        public Vector Pos;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class Vector
    {
        /// <summary>
        /// Sent as attributes of Pos rather than child elements.
        /// </summary>
        [XmlAttribute] public float x;
        [XmlAttribute] public float y;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class OSDTextConfiguration
    {
        public string Type;
        public string DateFormat;
        public string TimeFormat;
        /// <summary>
        /// A value-type field without a Specified flag is always written, so FontSize goes out as 0
        /// when not set.
        /// </summary>
        public int FontSize;
        public string PlainText;
        /// <summary>
        /// Always written as an attribute, false by default.
        /// </summary>
        [XmlAttribute] public bool IsPersistentText;
    }
}

namespace VideoLibrary.OnvifImaging
{
    [ServiceContract(Namespace = OnvifNs.Imaging)]
    [XmlSerializerFormat]
    public interface ImagingPort
    {
        [OperationContract(Action = OnvifNs.Imaging + "/GetOptions", ReplyAction = "*")]
        [return: MessageParameter(Name = "ImagingOptions")]
        ImagingOptions20 GetOptions(string VideoSourceToken);

        [OperationContract(Action = OnvifNs.Imaging + "/GetImagingSettings", ReplyAction = "*")]
        [return: MessageParameter(Name = "ImagingSettings")]
        ImagingSettings20 GetImagingSettings(string VideoSourceToken);

        [OperationContract(Action = OnvifNs.Imaging + "/SetImagingSettings", ReplyAction = "*")]
        void SetImagingSettings(string VideoSourceToken, ImagingSettings20 ImagingSettings, bool ForcePersistence);
    }

    public class ImagingPortClient : ClientBase<ImagingPort>, ImagingPort
    {
        public ImagingPortClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress) { }
        /// <summary>
        /// Each call forwards to the channel. The video source token comes from a VideoSource's
        /// token attribute.
        /// </summary>
        public ImagingOptions20 GetOptions(string VideoSourceToken) => Channel.GetOptions(VideoSourceToken);
        public ImagingSettings20 GetImagingSettings(string VideoSourceToken) => Channel.GetImagingSettings(VideoSourceToken);
        public void SetImagingSettings(string VideoSourceToken, ImagingSettings20 ImagingSettings, bool ForcePersistence)
            => Channel.SetImagingSettings(VideoSourceToken, ImagingSettings, ForcePersistence);
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class FloatRange
    {
        public float Min;
        public float Max;
    }

    [XmlType(Namespace = OnvifNs.Schema)]
    public class ImagingOptions20
    {
        public FloatRange Brightness;
        public FloatRange ColorSaturation;
        public FloatRange Contrast;
    }

    /// <summary>
    /// The member names are the exact wire text ON, OFF and AUTO.
    /// </summary>
    [XmlType(Namespace = OnvifNs.Schema)]
    public enum IrCutFilterMode { ON, OFF, AUTO }

    /// <summary>
    /// Members in schema order; settings read from the camera are sent back. Each is optional: a
    /// member the camera did not send is not sent back (XmlSerializer's *Specified members).
    /// </summary>
    [XmlType(Namespace = OnvifNs.Schema)]
    public class ImagingSettings20
    {
        public float Brightness;
        public float ColorSaturation;
        public float Contrast;
        public IrCutFilterMode IrCutFilter;
        /// <summary>
        /// On read, XmlSerializer sets each flag to true when the element appeared; on write, it
        /// omits any member whose flag is false. Setting Brightness on a new ImagingSettings20
        /// therefore also needs BrightnessSpecified = true, or the value is not sent. XmlIgnore
        /// keeps the flags themselves off the wire.
        /// </summary>
        [XmlIgnore] public bool BrightnessSpecified, ColorSaturationSpecified, ContrastSpecified, IrCutFilterSpecified;
    }
}
