/*
 * Drives two kinds of USB capture board through DirectShow. It builds separate filter graphs for
 * audio monitoring, raw preview, decoded H.264 preview, and recording to a file through a dump
 * filter, and it reads and writes encoder settings. Settings go through a settings graph that is
 * built lazily around the preview-side capture filter. S2253 calls go to its IS2253Cfg COM
 * interface under a lock, while S2263 calls read a whole kernel-streaming extension unit control
 * block, patch masked bits and write it back. S2263 overlays and time stamps are sent as bulk USB
 * messages over a WinUSB handle that Open must create first. Each graph builder stores its filters
 * and interfaces in fields that the matching Stop method removes and releases, and the running
 * flags decide which setters are refused and which sample grabber a callback attaches to.
 */
using DirectShowLib;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Text;
using System.Drawing;
using System.Drawing.Imaging;
using System.Security;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Runtime.CompilerServices;
using IComparer = System.Collections.IComparer;

namespace RenvoLor
{
    /// <summary>
    /// Common video routines built on DirectShow for S2253 and S2263 capture boards.
    /// 
    /// Although the S2263 board supports dual encoding, it cannot do it with one USB2 connection so
    /// Sensoray does not allow dual streaming. Even if you bypass their dll as we have done here,
    /// the USB2 pipeline is limited this way. Therefore no dual stream API is provided here.
    /// 
    /// This wrapper also uses Guids to communicate with the S2253tb and S2253tv drivers
    /// This wrapper can access USB Extended Units, which is how many actions on the S2263 are done.
    /// </summary>

    // Ignore Spelling: LAV Adispatch Hz BFMN xFFFF Nxm fs msec dll usec rectangled GGraph CGG Mpeg WCHAR

    public partial class Sensoray : IDisposable
    {
        #region Constants

        /// <summary>
        /// Property set GUID written into every extension unit property request that
        /// ExtensionUnitControl sends to the S2263 topology node.
        /// </summary>
        private static readonly Guid ExtensionUnit2263 = new Guid(430537539u, (ushort)29309, (ushort)25377, (byte)130, (byte)87, (byte)55, (byte)132, (byte)25, (byte)38, (byte)118, (byte)72);
        /// <summary>
        /// Service GUID handed to IMFGetService.GetService in AddVideoRenderer; the EVR display
        /// control is obtained through this service lookup rather than by casting the renderer.
        /// </summary>
        private static readonly Guid MrVideoRenderService = new Guid(278046828u, (ushort)43802, (ushort)17818, (byte)163, (byte)54, (byte)131, (byte)31, (byte)188, (byte)77, (byte)17, (byte)255);
        /// <summary>
        /// Topology node type that ExtensionUnitSelector matches while walking the capture filter's
        /// nodes to find the input selector.
        /// </summary>
        private static readonly Guid VideoSelector = new Guid(3757189604u, (ushort)63247, (ushort)4560, (byte)185, (byte)23, (byte)0, (byte)160, (byte)201, (byte)34, (byte)49, (byte)150);
        #endregion

        #region Enumerations

        /// <summary>
        /// GetAhdStandard decodes these from bits 1-2 of the S2263 video lock byte, so the numbers
        /// must stay 0-3 in this order.
        /// </summary>
        public enum AhdStandard
        {
            Cvbs = 0,
            Ahd = 1,
            Tvi = 2,
            Cvi = 3,
        }

        /// <summary>
        /// Each member's value is the bitrate number itself and is written unchanged to the S2253
        /// audio bitrate parameter or to the low bytes of the S2263 audio bitrate control; a number
        /// read back that is not listed becomes an unnamed enum value.
        /// </summary>
        public enum AudioBitrate
        {
            B96 = 96,
            B128 = 128,
            B192 = 192,
            B224 = 224,
            B256 = 256
        }

        /// <summary>
        /// The names for the two boards share the numbers 1 and 2, because the same integer is
        /// written to whichever board is present; converting a value back to a name therefore
        /// cannot tell which board's codec it means.
        /// </summary>
        public enum AudioMode
        {
            None = 0,
            S2253Pcm = 1,
            S2263Aac = 1,
            S2253Aac = 2,
            S2263Mp3 = 2
        }

        /// <summary>
        /// Fixed at construction. Almost every public method switches on it, sending S2253 work to
        /// the IS2253Cfg interface and S2263 work to extension unit controls or WinUSB.
        /// </summary>
        public enum BoardType
        {
            S2253 = 0,
            S2263
        }

        /// <summary>
        /// Only the ordinal matters: SetChromaFilter ORs its low three bits and its low two bits
        /// into two S2253 decoder register writes.
        /// </summary>
        public enum ChromaFilter
        {
            f1_2244MHz,
            f0_8782MHz,
            f0_7297MHz,
            f0_4986MHz,
            wf1_4170MHz,
            wf1_0303MHz,
            wf0_8438MHz,
            wf0_5537MHz
        }

        /// <summary>
        /// AddVideoDecoder creates a Microsoft or Broadcom decoder for those two members and the
        /// LAV decoder for every other member, with the hardware mode taken from the member;
        /// BuildPreviewGraph on S2253 uses the same split between an MJPEG decompressor and LAV.
        /// </summary>
        public enum Decoder
        {
            Microsoft = 0,
            DXVA2Native,
            DXVA2Copyback,
            IntelQuickSync,
            Broadcom,
            NoAcceleration
        }

        /// <summary>
        /// S2263 keeps this as a two-bit field in bits 6-7 of capture parameter byte 8, so only
        /// values 0-3 fit.
        /// </summary>
        public enum AspectRatio
        {
            None = 0,
            R4_3 = 1,
            R16_9 = 2
        }

        /// <summary>
        /// SetCombFilter keeps only the two low bits and shifts them left by two inside an S2253
        /// video register write.
        /// </summary>
        public enum CombFilter
        {
            None = 0,
            Chrominance = 1,
            Adaptive = 2,
            Both = 3
        }

        /// <summary>
        /// These status codes share the int return with HRESULTs from COM calls, and callers in
        /// this class test for a negative result, so every failure code must stay below zero.
        /// </summary>
        public enum ErrorType
        {
            Success = 0,
            Unspecified = -1,
            NotRunning = -2,
            Running = -3,
            Timeout = -4
        }

        /// <summary>
        /// Values are the level number times ten (1b is 9) and go straight to S2253; for S2263,
        /// Get/SetH264Level translate them to and from a 0-14 index.
        /// </summary>
        public enum H264Level
        {
            L1B = 9,
            L1_0 = 10,
            L1_1 = 11,
            L1_2 = 12,
            L1_3 = 13,
            L2_0 = 20,
            L2_1 = 21,
            L2_2 = 22,
            L3_0 = 30,
            L3_1 = 31,
            L3_2 = 32,
            L4_0 = 40,
            L4_1 = 41,
            L4_2 = 42,
            L5_0 = 50
        }

        /// <summary>
        /// These numbers are written unchanged to S2253. S2263 stores a two-bit code instead,
        /// mapped in Get/SetH264Profile as Main 1, High 3 and Baseline 0.
        /// </summary>
        public enum H264Profile
        {
            Baseline = 66,
            Main = 77,
            High = 100
        }

        /// <summary>
        /// For S2263 the ordinal is stored in the upper nibble of capture parameter byte 5, so the
        /// order of members is part of the device format; S2253 only distinguishes Interpolate from
        /// every other member.
        /// </summary>
        public enum InterlaceMode
        {
            Interpolate = 0,
            Interlace,
            FieldTop,
            FieldBottom,
            FieldInterlaced,
            FieldSeqTB,
            FieldSeqBT,
            FieldAlternate,
            FieldInterlacedTB,
            FieldInterlacedBT
        }

        /// <summary>
        /// Argument type for IS2253Cfg.SetMp4fParams.
        /// </summary>
        private enum S2253Mp4fType
        {
            MP4F_H264_VIDEO = 0,    /* traditional MP4 format */
            MP4F_H264_AUDIOVIDEO = 1,    /* traditional MP4 format */
            MP4F_MPEG4_VIDEO = 2,    /* traditional MP4 format */
            MP4F_MPEG4_AUDIOVIDEO = 3,    /* traditional MP4 format */
        };

        /// <summary>
        /// Each member's ordinal is the parameter id passed to IS2253Cfg.GetParam and SetParam, so
        /// inserting, removing or reordering members changes which driver parameter every later
        /// call addresses.
        /// </summary>
        private enum S2253Parameters
        {
            S2253_FIRMWARE_VERSION,/*!< RO:   IU- Returns the firmware version number */
            S2253_GPIO_INPUT_ENABLE,/*!< RW:  6UI- GPIO input bit enable mask, these bits are forced output regardless of I/O direction. */
            S2253_GPIO_INPUT_VALUE,/*!< RO: 8UIO- GPIO input value, direct read to read I/O port value. */
            S2253_GPIO_OUTPUT_VALUE,/*!< RW: O6I- GPIO output value, direct write to set I/O port pin values. */
            S2253_CLOCK,/*!< RW: 8UI-O Set or read the integer system clock value which modifies the system clock. */
            S2253_INPUT_VIDEO_STANDARD,/*!< RW: 8UI- Video input and output video standard: 1=NTSC  2=PAL*/
            S2253_CAPTURE_STATE,/*!< RW:    8-O Start, stop video capture port. */
            S2253_CAPTURE_WIDTH,/*!< RO: 8U-- Read video capture frame width in video pixels.  This may differ from the requested value when frame is resized. See resizing procedure*/
            S2253_CAPTURE_HEIGHT,/*!< RO: 8U-- Read video capture frame height in video pixels.  This may differ from the requested value when frame is resized. See resizing procedure*/
            S2253_CAPTURE_FORMAT,/*!< RW:    8-O Video codec format: 0=JPEG 1=MPEG2 2=MPEG4 3=H.264 */
            S2253_CAPTURE_BITRATE,/*!< RW:   I-O Video bitrate in bits per sec. */
            S2253_CAPTURE_BITRATE_MODE,/*!< RW:   I-O Video bitrate mode: 0=Constant Bit Rate 1=Variable Bit Rate */
            S2253_CAPTURE_JPEG_QUALITY,/*!< RW:   I-O Video JPEG codec quality setting, scale is dependent on driver: TB is 0-95, TV is 0-97 */
            S2253_CAPTURE_DECIMATION,/*!< RW:   I-O Video frame rate decimation: 0 standard, 2 is every other frame, -1 is every other two frames. */
            S2253_PREVIEW_STATE,/*!< RW:   I-O Start, stop video preview port. */
            S2253_PREVIEW_WIDTH,/*!< RW: 8U-O Video preview width in video pixels. */
            S2253_PREVIEW_HEIGHT,/*!< RW: 8U-O Video preview height in video pixels. */
            S2253_PREVIEW_FORMAT,/*!< RW:   I-O Video preview codec format: 0=JPEG 1=MPEG2 2=MPEG4 3=H.264 */
            S2253_PREVIEW_BITRATE,/*!< RW:   I-O Video preview bitrate in bits per sec. */
            S2253_PREVIEW_BITRATE_MODE,/*!< RW:   I-O Video bitrate mode: 0=Constant Bit Rate 1=Variable Bit Rate */
            S2253_PREVIEW_JPEG_QUALITY,/*!< RW:   I-O Video preview JPEG codec quality setting, driver clips the value: TB=0-95, TV=0-97 */
            S2253_PREVIEW_DECIMATION,/*!< RW:   I-O Video preview frame rate decimation: 0 standard, 2 is every other frame, -1 is every other two frames. */
            S2253_RECORD_STATE,/*!< RW:   I-O Start, stop audio record port. */
            S2253_RECORD_FORMAT,/*!< RW:    8-O Audio codec format: 0=PCM 1=ADPCM 2=MP3 3=AAC */
            S2253_RECORD_BITRATE,/*!< RW:  8UIO Audio bitrate: 256,224,192,128,96,80,64 kbits/sec.*/
            S2253_RECORD_SAMPLERATE,/*!< RW:   I-O Audio sample rate per second (ie: 48000 for 48kHz). */
            S2253_RECORD_INPUT,/*!< RW:   I-O Audio recording input source: 0=Mic/Audio1 1=Audio2 2=Audio3 */
            S2253_PLAYBACK_STATE,/*!< RW:   I-O Start, stop audio playback port. */
            S2253_PLAYBACK_FORMAT,/*!< RW:    -O Audio codec format: 0=PCM 1=ADPCM 2=MP3 3=AAC */
            S2253_PLAYBACK_SAMPLERATE,/*!< RW:    -O Get last ADTS AAC audio frame sample rate. */
            S2253_DEBUG_MESSAGE,/*!< -W:   --I Driver debugging message. */
            S2253_LOG_MESSAGE,/*!< -W: U--I Debug console tracing. */
            S2253_KLOG_MESSAGE,/*!< -W:   --I Kernel debugging message. */
            S2253_SET_OSD,/*!< -W:   --I Configure on-screen-display parameters. */
            S2253_BRIGHTNESS,/*!< RW:   --- Video brightness, 0 through 254, default=110. */
            S2253_CONTRAST,
            S2253_SATURATION,
            S2253_HUE,
            S2253_INTERPOLATE,/*!< RW:   --- Capture video frame rate decimation mode: 0=run, 1=even each video even field, 2=odd each video odd field */
            S2253_ECHO_TIMESTAMP,/*!< RW:U ?--- Return captured frame monotonic timestamp in system usecs from last ioctl. */
            S2253_FIRST_SCR,/*!< RW:   --- Capture monotonic timestamp of first captured frame for encoder synchronization. */
            S2253_TIMESTAMP,/*!<  W:U   I-- Write value into usec timer so later frames show time since capture. */
            S2253_RECORD_ADTS,/*!< RW:   --- Enable AAC ADTS headers. */
            S2253_RECORD_CHANNELS,/*!< RW:   --- Audio channels. */
            S2253_MFG_INFO,/*!< R:     -- (Deprecated) Serial number and PCB version info. */
            S2253_CAPTURE_CROP_LEFT,/*!< RW: I     --- Capture width crop offset from edge, must be multiple of 8. */
            S2253_CAPTURE_CROP_RIGHT,/*!< RW:I     --- Capture width crop offset from edge, must be multiple of 8. */
            S2253_CAPTURE_FLIP,/*!< RW:I     --- Vertical flip the captured frames at 0=standard. */
            S2253_CAPTURE_ABITRATE,/*!< RW: 8-O   --- Capture audio bits per second 44.1=0 to 320k=8, zero mutes the audio. */
            S2253_CAPTURE_ADTS,/*!< RW: 8-O   --- Capture audio ADTS set duration. */
            S2253_CAPTURE_GOPSIZE,/*!< RW: 8-O   --- Capture group of picture group size. */
            S2253_CAPTURE_IDRFRAMES,/*!< RW: 8-O   --- Capture sets identifier IDR vs. regular I frames. */
            S2253_CAPTURE_ACHANNELS,/*!< RW: I     --- Enable PCM audio output on the PCI bus. */
            S2253_PREVIEW_CROP_LEFT,/*!< RW: I     --- Preview width crop offset from edge, must be multiple of 8. */
            S2253_PREVIEW_CROP_RIGHT,/*!< RW:I     --- Preview width crop offset from edge, must be multiple of 8. */
            S2253_PREVIEW_FLIP,/*!< RW:I     --- Vertical flip the preview frames at 0=standard. */
            S2253_PREVIEW_ABITRATE,/*!< RW: 8-O   --- Preview audio bits per second 44.1=0 to 320k=8, zero mutes the audio. */
            S2253_PREVIEW_ADTS,/*!< RW: 8-O   --- Preview audio ADTS set duration. */
            S2253_PREVIEW_GOPSIZE,/*!< RW: 8-O   --- Preview group of picture group size. */
            S2253_PREVIEW_IDRFRAMES,/*!< RW: 8-O   --- Preview sets identifier IDR vs. regular I frames. */
            S2253_PREVIEW_ACHANNELS,/*!< RW: I     --- Enable preview PCM audio output on the PCI bus. */
            S2253_RECORD_VOLUME,/*!< RW:   --- Set scalar volume value for audio microphone input.  */
            S2253_RECORD_AGC,/*!< RW:   --- Enable automatic gain control, normally on.  */
            S2253_PLAYBACK_CHANNELS,/*!< RW:    -O Audio number of channels */
            S2253_PLAYBACK_VOLUME,/*!< RW:    -O Set scalar volume value for audio output. */
            S2253_SYSTEM_REBOOT,/*!< -W:   --I Reboot encoder *.sys file and send remove GUID message. */
            S2253_OUTPUT_MODE,/*!< RW:   ---: Output mode: 0=Pass through (PAL/NTSC), 1=Test signal (PAL/NTSC) */
            S2253_OUTPUT_VIDEO_STANDARD,/*!< RW:   --- Video output standard (use same as for input) */
            S2253_OUTPUT_STATE,/*!< RW:   ---: Start, stop video output port. */
            S2253_OUTPUT_FORMAT,/*!< RW:   ---: Video output codec format: (use same as for input) */
            S2253_OUTPUT_DECIMATION,/*!< RW:   ---: Video output frame rate decimation: not used */
            S2253_CAPTURE_USER_DATA,/*!< RW:  8-O   --- Set and embed a user data PDU. */
            S2253_CAPTURE_USER_INTERVAL,/*!< RW: 8-O   --- Set interval for repeating user data PDU. */
            S2253_CAPTURE_ASPECT_RATIO,/*!< RW: 8-O   --- Select aspect ratio for video encode: 0=no change, 1=4:3, 2=16:9  */
            S2253_CAPTURE_IFRAME_HDR,/*!< RW: 8-O   --- Add annex B NAL header to IDR frames: NAL type 5 */
            S2253_CAPTURE_H264_PROFILE,/*!< RW: 8-O   --- H.264 profile */
            S2253_CAPTURE_H264_LEVEL,/*!< RW: 8-O   --- H.264 level */
            S2253_CAPTURE_AUDIO_DELAY,/*!< RW: ?     --- delay from system clock to audio zero in seconds */
            S2253_CAPTURE_CC_ENABLE,/*!< RW: 8-O   --- Enable parsing and embedding CEA 708 captions from S2253 board */
            S2253_PREVIEW_USER_DATA,/*!< RW:  8-O   --- Set and embed a user data PDU. */
            S2253_PREVIEW_USER_INTERVAL,/*!< RW: 8-O   --- Set interval for repeating user data PDU. */
            S2253_PREVIEW_ASPECT_RATIO,/*!< RW: 8-O   --- Select aspect ratio for video encode: 0=no change, 1=4:3, 2=16:9  */
            S2253_PREVIEW_IFRAME_HDR,/*!< RW: 8-O   --- Add annex B NAL header to IDR frames: NAL type 5 */
            S2253_PREVIEW_H264_PROFILE,/*!< RW: 8-O   --- H.264 profile */
            S2253_PREVIEW_H264_LEVEL,/*!< RW: 8-O   --- H.264 level */
            S2253_PREVIEW_AUDIO_DELAY,/*!< RW: ?     --- delay from system clock to audio zero in seconds */
            S2253_PREVIEW_CC_ENABLE,/*!< RW: 8-O   --- Enable parsing and embedding CEA 708 captions from S2253 board */
            S2253_OUTPUT_WIDTH,/*!< RW:  8UIO Video output width in pixels.  See S2253_CAPTURE_WIDTH */
            S2253_OUTPUT_HEIGHT,/*!< RW:  8UIO Video output height in pixels.  See S2253_CAPTURE_HEIGHT*/
            /// <summary>
            /// The explicit 89 and 90 fix the ids from here on, however many members precede them;
            /// everything after S2253_INPUT_HVLOCK counts up from 90.
            /// </summary>
            S2253_OUTPUT_LATENCY_MODE = 89,/*!< -W:    --- Video output pipeline mode, not used */
            S2253_INPUT_HVLOCK = 90,/*!< RO:   IU- Video input and output lock, 0=no lock 1=video digitizer is locked 2=encoder & audio clock locked */
            S2253_INPUT_SEL,/*!< RW:   IU- Video HiDef input */
            S2253_XLED_MODE,
            S2253_FRAME_COUNTER,/*!< RO:  8UIO Frame time counter.  Reading value resets counter to zero. */
            S2253_TV_VCR_MODE,/*!< RW:   8US Video TV-VCR mode, driver clips the value: 0=VCR and 1=TV */
            S2253_CAPTURE_TIMEOUTS,/*!< RO:   --- Current number of video capture timeouts */
            S2253_INPUT_H_ADJUST,/*!< RW:   -O- Video input and output horizontal adjust (0 - 4095) maps to (-63.0us to +63.0us) Default: 900*/
            S2253_INPUT_V_ADJUST,/*!< RW:   -O- Video input and output vertical adjust (0 - 4095) maps to (-265.0us to +265.0us) Default: 2048*/
            S2253_INPUT_FIELD_MODE,
            S2253TB_ENCODER_RESET,/*!< --:   8X- Video encoder reset, clears time stamp */
            S2253TB_ENCODER_READ,/*!< R:   8X-- Video encoder read current time stamp*/
            S2253TB_GPS_DATA,
            S2253TB_GPS_READSTATUS,
            S2253TB_GPIO_CONFIG,
            S2253TB_GPIO_WRITE,
            S2253TB_GPIO_READ,
            S2253TB_ECHO,
            S2253TB_GPS_ENABLE,
            S2253TB_VERSION_READ,
            S2253TB_COMSTAT_READ,
            S2253TB_XIO_ENABLE,
            S2253TB_XIO_READ,
            S2253TB_XIO_PAUSE,
            S2253TB_GPS_LATITUDE,
            S2253TB_GPS_LONGITUDE,
            S2253TB_GPS_SPEED,
            S2253TB_GPS_COURSE,
            S2253TB_GPS_UTC_TIME,
            S2253TB_GPS_UTC_DATE,
            S2253TB_GPS_SATELLITES,
            S2253TB_GPS_LOCK,
            S2253TB_GPS_GGA,
            S2253TB_GPS_GSA,
            S2253TB_GPS_GSV,
            S2253TB_GPS_RMC,
            S2253TB_ENC_ASYNCEN,
            S2253TB_ONLINE,
            S2253TB_ENCODER_LOAD,
            S2253TB_SUSPEND,
            S2253_CAPTURE_INTRAFRAMEQP,
            S2253_CAPTURE_INTERPFRAMEQP,
            S2253_CAPTURE_TRIGGER,
            S2253_CAPTURE_INTERLACE,
            S2253_CAPTURE_PIXELRANGE,
            S2253_CAPTURE_RESERVED6,
            S2253_CAPTURE_RESERVED7,
            S2253_CAPTURE_RESERVED8,
            S2253_PREVIEW_INTRAFRAMEQP,
            S2253_PREVIEW_INTERPFRAMEQP,
            S2253_PREVIEW_TRIGGER,
            S2253_PREVIEW_INTERLACE,
            S2253_PREVIEW_PIXELRANGE,
            S2253_PREVIEW_RESERVED6,
            S2253_PREVIEW_RESERVED7,
            S2253_PREVIEW_RESERVED8,
            S2253_INPUT_CROP_LEFT,
            S2253_INPUT_CROP_TOP,
            S2253_INPUT_CROP_WIDTH,
            S2253_INPUT_CROP_HEIGHT,
            S2253_EXT_CLKDIV,
            S2253_OUTPUT_TRIGGER,
            S2253_INPUT_FREEZE,
            S2253_FREEZE_TRIGGER,
            S2253_READ_EEPROM,
            S2253_BOOTLOADER_VERSION,
            S2253_READ_FILE,
            S2253_OUTPUT_VGA,
            S2253_USB_RESET,
            S2253TB_GPS_ALTITUDE,
            S2253_BLACK_LEVEL,
            S2253_CPU_LOAD,
            S2253TB_ENCODER_SCALE_FACTOR,
            S2253TB_ENCODER_READ_SCALED,
            S2253_VIDREG_WRITE,
            S2253_INPUT_AUTOGAIN,
            S2253_INPUT_AUTOBRIGHTNESS,
            S2253_MPEG_TS_PID_PMT,
            S2253_MPEG_TS_PID_AUDIO,
            S2253_MPEG_TS_PID_VIDEO,
            S2253_MPEG_TS_PID_PCR,
            S2253_MPEG_TS_PES_ID_AUDIO,
            S2253_MPEG_TS_PES_ID_VIDEO,
            S2253_DIPSWITCH_READ,
            S2253_LAST_PARAM
        }

        /// <summary>
        /// Command codes written into the low bytes of the XU_COMMAND control by FirmwareUpdateMode
        /// and RebootEncoder.
        /// </summary>
        private enum S2263XUCommands
        {
            XU_COMMAND_FW_UPLOAD = 0x1,
            XU_COMMAND_STOP_STREAM_A = 0x2,
            XU_COMMAND_STOP_STREAM_B = 0x3,
            XU_COMMAND_REBOOT = 0x4,
            XU_COMMAND_CAPTURE_PAUSE = 0x5,
            XU_COMMAND_CAPTURE_RESUME = 0x6,
            XU_COMMAND_PREVIEW_PAUSE = 0x7,
            XU_COMMAND_PREVIEW_RESUME = 0x8,
            XU_COMMAND_DISABLE_NO_LOCK_MSG = 0x9,
            XU_COMMAND_ENABLE_NO_LOCK_MSG = 0xa,
            XU_COMMAND_TEST_WATCHDOG_RESET = 0xb,
            XU_COMMAND_SNAPSHOT = 0xc,
            XU_COMMAND_COLORKILLER_ENABLE = 0xd,
            XU_COMMAND_COLORKILLER_DISABLE = 0xe
        };

        /// <summary>
        /// Property ids for S2263 extension unit controls. Several names share an id because one
        /// 10-byte control block holds several fields at different byte offsets; for example, id 10
        /// is read at offset 0 for frame rate, 4 for width, 6 for height and 8 for the interlace
        /// flag.
        /// </summary>
        private enum S2263XUControls
        {
            XU_CONTROL_BASE = 0,
            XU_BITRATE = 1,
            XU_CAPTURE_CROP = 1,
            XU_GOPSIZE = 2,
            XU_PREVIEW_CROP = 2,
            XU_RATEMODE = 3,
            XU_FIRMWARE_VERSION = 4,
            XU_SERIAL_NUMBER = 5,
            XU_BOARD_INFO = 5,
            XU_H264_LEVEL = 6,
            XU_H264_PROFILE = 7,
            XU_CAPTURE_INTERLACED = 8,
            XU_PREVIEW_INTERLACED = 9,
            XU_VIDDEC_FRAMERATE = 10,
            XU_VIDDEC_INFO = 10,
            XU_VIDDEC_WIDTH = 11,
            XU_OVERLAY_HEADER = 11,
            XU_VIDDEC_HEIGHT = 12,
            XU_OVERLAY_DATA = 12,
            XU_VIDDEC_INTERLACED = 13,
            XU_CAPTURE_PARAMS = 13,
            XU_FIRMWARE_TIMESTAMP = 14,
            XU_PREVIEW_PARAMS = 14,
            XU_VIDEO_LOCK = 15,
            XU_AUDIO_INPUT = 16,
            XU_CAPTURE_STATE = 17,
            XU_PREVIEW_STATE = 18,
            XU_RESERVED1 = 19,
            XU_AUDIO_BITRATE = 20,
            XU_AUDIO_VOLUME = 21,
            XU_AUDIO_SAMPLERATE = 22,
            XU_AUDIO_CHANNELS = 23,
            XU_AUDIO_ENCODING = 24,
            XU_COMMAND = 25,
            XU_JPEG_QUALITY = 26,
            XU_DISPLAY_PARAMS = 26,
            XU_CAPTURE_MODE = 27,
            XU_LOG_DATA = 28,
            XU_RESERVED2 = 29,
            XU_RESERVED3 = 30,
            XU_CPU_LOAD = 31,
            XU_INTERRUPTS = 32,
            XU_VIDEO_STATS = 33,
            XU_TRACE_DATA = 34,
            XU_VIDDEC_REG_ADDR = 35,
            XU_VIDDEC_REG_VALUE = 36,
            XU_FRAMESIZE_RINGBUFFER = 37,
            XU_OVERLAY_DATA60 = 38
        }

        /// <summary>
        /// The values line up with the DirectShow AnalogVideoStandard flags, which is why the graph
        /// builders pass them straight to put_TVFormat; S2253 parameter writes map them to 1 or 2
        /// instead.
        /// </summary>
        public enum VideoStandard
        {
            Ntsc = 1,
            Pal = 16
        }

        /// <summary>
        /// Stored in byte 2 of the S2263 display parameter block.
        /// </summary>
        public enum Output
        {
            Cvideo = 0,
            Dvi = 2
        }

        /// <summary>
        /// Written unchanged to byte 0 of the S2263 display block or to the S2253 output mode
        /// parameter.
        /// </summary>
        public enum OutputMode
        {
            Idle = 0,
            Passthru = 1,
            Colorbars = 2,
            PassthruSd = 6
        }

        /// <summary>
        /// S2263 stores the value in byte 1 of the display block; on S2253 only Vga versus any
        /// other member is written.
        /// </summary>
        public enum OutputStandard
        {
            Auto = 0,
            Vga = 4,
            Ntsc = 5,
            Pal = 6,
            m480P60 = 7,
            m576P50 = 8,
            m720P60 = 9,
            m720P50 = 10,
            m720P30 = 11,
            m1080I60 = 12,
            m1080I50 = 13,
            m1080P30 = 14,
            m1080P25 = 15,
            m1080P24 = 16
        }

        /// <summary>
        /// Bit fields combined with OR: bits 0-1 font, 2-3 background, 4-7 date format and 8-9
        /// seconds. The zero member of each field is its default and aliases Disabled. Example:
        /// Font16x16 | BackShaded | DateDDMMYY | SecondsTenths is 0x2 + 0x8 + 0x30 + 0x100 = 0x13A.
        /// </summary>
        public enum OverlayMode
        {
            Disabled = 0,
            Font8x14 = 0x1,
            Font16x16 = 0x2,
            BackSolid = 0,
            BackTransparent = 0x4,
            BackShaded = 0x8,
            BackDarkShaded = 0xc,
            DateMMDDYYYY = 0,
            DateDDMMYYYY = 0x10,
            DateMMDDYY = 0x20,
            DateDDMMYY = 0x30,
            DateMMMDDYYYY = 0x40,
            DateDDMMMYYYY = 0x50,
            DateMMMDDYY = 0x60,
            DateDDMMMYY = 0x70,
            DateMMMDDcYYYY = 0x80,
            DateDDMMMYYYY2 = 0x90,
            DateMMMDDcYY = 0xa0,
            DateDDMMMYY2 = 0xb0,
            SecondsNone = 0,
            SecondsTenths = 0x100,
            SecondsHundredths = 0x200,
            SecondsThousandths = 0x300
        }

        /// <summary>
        /// GetStyledTextOverlayBuffer tests these flags one by one: Bold, Italic and Underline
        /// become font styles, while Outline and Shadow each add a stroked copy of the text path
        /// under the white fill.
        /// </summary>
        public enum OverlayStyle
        {
            Bold = 0x1,
            Italic = 0x2,
            Underline = 0x4,
            Outline = 0x8,
            Shadow = 0x10
        }

        /// <summary>
        /// Chooses which renderer AddVideoRenderer creates, and so which control interface
        /// RepaintPreview, ResizePreview and TakeSnapshot use.
        /// </summary>
        public enum Renderer
        {
            Vmr7 = 0,
            Vmr9,
            Evr
        }

        #endregion

        #region Class Variables

        /// <summary>
        /// Frame rate in Hz used to fill AvgTimePerFrame in 100 ns units; 25 gives 10000000 / 25 =
        /// 400000. SetVideoStandard switches it between 30 and 25.
        /// </summary>
        private int m_framerate = 25;
        /// <summary>
        /// Makes Dispose run the stop calls only the first time.
        /// </summary>
        private bool disposedValue;

        #endregion

        #region Private Variables

        /// <summary>
        /// Zero-based position among devices that share the board's friendly name; each Get*Filter
        /// method uses it to pick one board when several are attached.
        /// </summary>
        private int m_index;
        private BoardType m_type;
        /// <summary>
        /// Applied to the capture filters through put_TVFormat when the preview and record graphs
        /// are built; changed by SetVideoStandard(VideoStandard).
        /// </summary>
        private VideoStandard m_standard = VideoStandard.Pal;

        /// <summary>
        /// Frame size for recording and for the decoded stream, used in the media types of
        /// BuildRecordGraph and the decoded graphs.
        /// </summary>
        private int m_rWidth;
        private int m_rHeight;
        /// <summary>
        /// Raw preview frame size, used in the BuildPreviewGraph media types and as the snapshot
        /// rectangle while raw preview runs.
        /// </summary>
        private int m_vWidth;
        private int m_vHeight;

        /// <summary>
        /// Last mode passed to SetAudioMode; S2253 has no read-back here, so GetAudioMode returns
        /// this copy.
        /// </summary>
        private AudioMode m_aMode;
        /// <summary>
        /// Window handle of the preview, kept so RepaintPreview can be called without passing it
        /// again.
        /// </summary>
        private nint m_handle;

        private Decoder m_accel = Decoder.Microsoft;
        private Renderer m_preview = Renderer.Evr;
        /// <summary>
        /// Output path; an empty string makes BuildRecordGraph end in a null renderer instead of
        /// the dump filter.
        /// </summary>
        private string? m_file;

        /// <summary>
        /// m_videoRunning is set by all three video start methods and makes most setters return
        /// Running; the other flags tell which graph is live and steer GetPreviewStatus,
        /// TakeSnapshot and RegisterCallback.
        /// </summary>
        private bool m_videoRunning;
        private bool m_audioRunning;
        private bool m_recordRunning;
        private bool m_previewRunning;
        private bool m_decodedRunning;

        /// <summary>
        /// Callback objects for the record, video and audio grabbers; RegisterCallback and
        /// RegisterAudioCallback replace or clear them.
        /// </summary>
        private SampleGrabberCB? m_rCallback;
        private SampleGrabberCB? m_vCallback;
        private SampleGrabberCB? m_aCallback;

        /// <summary>
        /// Four independent graphs: settings (no method here runs it), record, video preview and
        /// audio. Each has its own build and teardown path, and StartRecord checks only the record
        /// flag, so recording and preview can run together.
        /// </summary>
        private IGraphBuilder? m_sGraph;
        private IGraphBuilder? m_rGraph;
        private IGraphBuilder? m_vGraph;
        private IGraphBuilder? m_aGraph;

        /// <summary>
        /// Capture filter held by the settings graph; IS2253Cfg, IAMVideoProcAmp and the KS
        /// topology interfaces are all cast from this one instance.
        /// </summary>
        private IBaseFilter? m_sCapture;

        private IBaseFilter? m_aCapture;
        private IBaseFilter? m_aSample;
        private IBaseFilter? m_aRenderer;

        /// <summary>
        /// Filters of the video graph m_vGraph. Members that a given board or mode does not use
        /// stay null, and StopStream skips them.
        /// </summary>
        private IBaseFilter? m_vCrossbar;
        private IBaseFilter? m_vCapture;
        private IBaseFilter? m_vSample;
        private IBaseFilter? m_tsoutput;
        private IBaseFilter? m_demux;
        private IBaseFilter? m_vDecoder;
        private IBaseFilter? m_colorconv;
        private IBaseFilter? m_vRenderer;

        /// <summary>
        /// Filters of the record graph; m_tee and m_dump are also used by BuildDecodedRecordGraph
        /// inside m_vGraph.
        /// </summary>
        private IBaseFilter? m_rCrossbar;
        private IBaseFilter? m_rCapture;
        private IBaseFilter? m_rSample;
        private IBaseFilter? m_tee;
        private IBaseFilter? m_dump;
        private IBaseFilter? m_null;

        /// <summary>
        /// WinUSB interface path found by GetWinusbPath and used to open m_winusb.
        /// </summary>
        private string? m_captureUsb;

        /// <summary>
        /// Device path of the settings capture filter; Open uses it to locate the WinUSB interface
        /// of the same physical board.
        /// </summary>
        private string? m_captureUvc;
        private WinUSB? m_winusb;

        /// <summary>
        /// Control interfaces cast from each graph for Run, Stop and GetState.
        /// </summary>
        private IMediaControl? m_rMedia;
        private IMediaControl? m_vMedia;
        private IMediaControl? m_aMedia;

        /// <summary>
        /// Used only to clear the graph's reference clock before running.
        /// </summary>
        private IMediaFilter? m_rFilt;
        private IMediaFilter? m_vFilt;

        /// <summary>
        /// Volume control of the audio graph; null whenever no audio graph exists.
        /// </summary>
        private IBasicAudio? m_aBasic;

        /// <summary>
        /// Grabber interfaces used to attach sample callbacks.
        /// </summary>
        private ISampleGrabber? m_rISample;
        private ISampleGrabber? m_vISample;
        private ISampleGrabber? m_aISample;

        /// <summary>
        /// Renderer control interfaces; after AddVideoRenderer only the pair matching m_preview is
        /// set.
        /// </summary>
        private IVMRFilterConfig? m_vV7Filt;
        private IVMRWindowlessControl? m_vV7Ctrl;
        private IVMRFilterConfig9? m_vV9Filt;
        private IVMRWindowlessControl9? m_vV9Ctrl;
        private IMFGetService? m_vMfSvc;
        private IMFVideoDisplayControl? m_vMfCtrl;
        /// <summary>
        /// Renderer quality statistics, read by GetPreviewFramerate.
        /// </summary>
        private IQualProp? m_vQualProp;
        /// <summary>
        /// Analog decoder interfaces of the record and preview capture filters, used only to set
        /// the TV format.
        /// </summary>
        private IAMAnalogVideoDecoder? m_rAnDec;
        private IAMAnalogVideoDecoder? m_vAnDec;
        /// <summary>
        /// Cast lazily from the settings capture filter the first time AMProcAmpProperty runs.
        /// </summary>
        private IAMVideoProcAmp? m_sProcess;
        /// <summary>
        /// Cached KS control on the device-specific topology node, with its node index in m_nodeId;
        /// ExtensionUnitControl finds it once.
        /// </summary>
        private IKsControl? m_ksControl;

        /// <summary>
        /// Non-null only on S2253 after a successful BuildSettingsGraph; every S2253 helper checks
        /// it.
        /// </summary>
        private IS2253Cfg? m_s2253Cfg;
        /// <summary>
        /// Serializes all IS2253Cfg calls so that two threads changing settings never overlap a
        /// driver call.
        /// </summary>
        private object m_s2253CfgLock = new();
        private int m_nodeId;

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// Stores the board and index and sets default sizes: S2263 records at 1920x1080 and
        /// previews at 720x480, while S2253 uses 720x576 for both. No device is opened until a
        /// graph is built or a setting is accessed.
        /// </summary>
        public Sensoray(BoardType type, int index)
        {
            m_type = type;
            m_index = index;
            if (type == BoardType.S2263)
            {
                m_rWidth = 1920;
                m_rHeight = 1080;
                m_vWidth = 720;
                m_vHeight = 480;
            }
            else
            {
                m_rWidth = m_vWidth = 720;
                m_rHeight = m_vHeight = 576;
            }
        }


        /// <summary>
        /// Stops the audio, record and video graphs in turn; each stop method releases its COM
        /// objects and tolerates a graph that was never built. The settings graph and WinUSB handle
        /// are not released here; Close does that.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                StopAudio();
                StopRecord();
                StopStream();
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            // Do not change this code. Put cleanup code in 'Dispose(bool disposing)' method
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The finalizer runs the same stop sequence for an object that was never disposed.
        /// </summary>
        ~Sensoray()
        {
            // Do not change this code. Put cleanup code in 'Dispose(bool disposing)' method
            Dispose(disposing: false);
        }
        #endregion

        /// <summary>
        /// Creates the H.264 decoder for the decoded graphs according to m_accel and adds it to
        /// m_vGraph, which must already exist.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void AddVideoDecoder()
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
                // LAV is switched to runtime configuration before the other settings, has its tray
                // icon hidden, and gets a hardware mode mapped from m_accel; a member without a
                // case keeps HWAccel_None.
                m_vDecoder = (IBaseFilter)new LAVVideoDecoder();
                ILAVVideoSettings extDecoder = (ILAVVideoSettings)m_vDecoder;
                extDecoder.SetRuntimeConfig(true);
                extDecoder.SetTrayIcon(false);
                LAVHWAccel lavAccel = LAVHWAccel.HWAccel_None;
                switch (m_accel)
                {
                    case Decoder.DXVA2Native: lavAccel = LAVHWAccel.HWAccel_DXVA2Native; break;
                    case Decoder.DXVA2Copyback: lavAccel = LAVHWAccel.HWAccel_DXVA2; break;
                    case Decoder.IntelQuickSync: lavAccel = LAVHWAccel.HWAccel_QuickSync; break;
                    case Decoder.NoAcceleration: lavAccel = LAVHWAccel.HWAccel_None; break;
                }
                extDecoder.SetHWAccel(lavAccel);
            }
            m_vGraph!.AddFilter(m_vDecoder, "Video Decoder");
        }


        /// <summary>
        /// Creates the renderer chosen by m_preview in windowless mode with aspect-ratio correction
        /// off, keeps its control interface for the repaint, resize and snapshot calls, and adds it
        /// to m_vGraph.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private void AddVideoRenderer()
        {
            switch (m_preview)
            {
                case Renderer.Vmr7:
                    m_vRenderer = (IBaseFilter)new VideoMixingRenderer();
                    m_vV7Filt = (IVMRFilterConfig)m_vRenderer;
                    m_vV7Filt.SetRenderingMode(VMRMode.Windowless);
                    m_vV7Filt.SetNumberOfStreams(1);
                    m_vV7Ctrl = (IVMRWindowlessControl)m_vRenderer;
                    m_vV7Ctrl.SetAspectRatioMode(VMRAspectRatio.None);
                    break;
                case Renderer.Vmr9:
                    m_vRenderer = (IBaseFilter)new VideoMixingRenderer9();
                    m_vV9Filt = (IVMRFilterConfig9)m_vRenderer;
                    m_vV9Filt.SetRenderingMode(VMRMode9.Windowless);
                    m_vV9Filt.SetNumberOfStreams(1);
                    m_vV9Ctrl = (IVMRWindowlessControl9)m_vRenderer;
                    m_vV9Ctrl.SetAspectRatioMode(VMRAspectRatio9.None);
                    break;
                case Renderer.Evr:
                    m_vRenderer = (IBaseFilter)new EnhancedVideoRenderer();
                    m_vMfSvc = (IMFGetService)m_vRenderer;
                    // Both GUIDs are copied to locals because GetService takes them by reference.
                    Guid service = MrVideoRenderService;
                    Guid iid = typeof(IMFVideoDisplayControl).GUID;
                    m_vMfSvc.GetService(ref service, ref iid, out var o);
                    m_vMfCtrl = (IMFVideoDisplayControl)o;
                    m_vMfCtrl.SetAspectRatioMode(MFVideoARMode.None);
                    break;
                default:
                    break;
            }
            // IQualProp is cast from whichever renderer was created and later supplies the average
            // frame rate.
            m_vQualProp = (IQualProp)m_vRenderer;
            m_vGraph!.AddFilter(m_vRenderer, "Video Renderer");
        }

        /// <summary>
        /// Enumerates KS audio devices, picks the m_index-th device with the board's audio name,
        /// binds its moniker to a filter and returns its path. A missing device or too few matches
        /// lands in the catch and returns null for both outputs; the device list is disposed in
        /// every case.
        /// </summary>
        private void GetAudioCaptureFilter(out IBaseFilter filter, out string devicepath)
        {
            DsDevice[] devlist = DsDevice.GetDevicesOfCat(FilterCategory.AMKSAudio);
            DsDevice device = null!;
            try
            {
                switch (m_type)
                {
                    case BoardType.S2253:
                        // FindAll keeps enumeration order. Indexing past the matches throws, and
                        // the catch turns that into null outputs.
                        device = devlist.ToList().FindAll(x => x.Name == "Sensoray 2253 Audio")[m_index];
                        break;
                    case BoardType.S2263:
                        device = devlist.ToList().FindAll(x => x.Name == "Sensoray Model 2263 Audio")[m_index];
                        break;
                }
                Guid iid = typeof(IBaseFilter).GUID;
                device.Mon.BindToObject(null, null, ref iid, out object o);
                filter = (IBaseFilter)o;
                devicepath = device.DevicePath;
            }
            catch (Exception)
            {
                filter = null!;
                devicepath = null!;
            }
            finally
            {
                foreach (DsDevice dev in devlist)
                    dev.Dispose();
            }
        }


        /// <summary>
        /// Binds an audio renderer: the first whose name contains name, or the device named exactly
        /// "Default DirectSound Device" when name is empty. Find returns null when nothing matches,
        /// so the moniker access throws and the catch returns a null filter.
        /// </summary>
        private void GetAudioOutputFilter(out IBaseFilter filter, string name = "")
        {

            DsDevice[] devlist = DsDevice.GetDevicesOfCat(FilterCategory.AudioRendererCategory);
            DsDevice device = null!;
            try
            {
                if (name != "")
                    device = devlist.ToList().Find(x => x.Name.Contains(name))!;
                else
                    device = devlist.ToList().Find(x => x.Name == "Default DirectSound Device")!;
                Guid iid = typeof(IBaseFilter).GUID;
                device.Mon.BindToObject(null, null, ref iid, out object o);
                filter = (IBaseFilter)o;
            }
            catch (Exception)
            {
                filter = null!;
            }
            finally
            {
                foreach (DsDevice dev in devlist)
                    dev.Dispose();
            }
        }

        /// <summary>
        /// Returns the crossbar that belongs to the same device as a capture filter; only S2253
        /// boards have one, so any other board gets null at once.
        /// </summary>
        private void GetCrossbarCaptureFilter(out IBaseFilter filter, string devicepath, bool preview = false)
        {
            filter = null!;
            if (m_type != BoardType.S2253) return;
            // Strip off the last part of the device path
            devicepath = devicepath.Substring(0, devicepath.LastIndexOf('#'));
            // The path is compared with its last '#'-separated part removed, so sibling filters of
            // the same device match; a path "a#b#c" is shortened to "a#b".
            DsDevice[] devlist = DsDevice.GetDevicesOfCat(FilterCategory.AMKSCrossbar);
            // Matches are taken in enumeration order: the first is the preview crossbar and the
            // second the record crossbar. Too few matches throw and leave filter null.
            try
            {
                // Preview crossbar has the first index, record crossbar the second
                DsDevice device = devlist.ToList().FindAll(x => x.DevicePath.Contains(devicepath))[preview ? 0 : 1];
                Guid iid = typeof(IBaseFilter).GUID;
                device.Mon.BindToObject(null, null, ref iid, out object o);
                filter = (IBaseFilter)o;
            }
            catch (Exception)
            {
            }
            finally
            {
                foreach (DsDevice dev in devlist)
                    dev.Dispose();
            }
        }

        /// <summary>
        /// Binds the video capture filter for this board. S2253 exposes separate filters, A for
        /// preview and settings and B for record, while S2263 has one filter with several outputs,
        /// so the preview flag matters only on S2253; failures return null outputs.
        /// </summary>
        private void GetVideoCaptureFilter(out IBaseFilter filter, out string devicepath, bool preview = false)
        {
            DsDevice[] devlist = DsDevice.GetDevicesOfCat(FilterCategory.AMKSCapture);
            DsDevice device = null!;
            try
            {
                switch (m_type)
                {
                    case BoardType.S2253:
                        if (preview)
                            device = devlist.ToList().FindAll(x => x.Name == "Sensoray 2253 Capture A")[m_index];
                        else
                            device = devlist.ToList().FindAll(x => x.Name == "Sensoray 2253 Capture B")[m_index];
                        break;
                    case BoardType.S2263:
                        device = devlist.ToList().FindAll(x => x.Name == "Sensoray Model 2263 Video")[m_index];
                        break;
                }
                Guid iid = typeof(IBaseFilter).GUID;
                device.Mon.BindToObject(null, null, ref iid, out object o);
                filter = (IBaseFilter)o;
                devicepath = device.DevicePath;
            }
            catch (Exception)
            {
                filter = null!;
                devicepath = null!;
            }
            finally
            {
                foreach (DsDevice dev in devlist)
                    dev.Dispose();
            }
        }
        /// <summary>
        /// Builds capture, sample grabber and audio renderer into m_aGraph, letting Connect
        /// negotiate both links. A missing capture or renderer returns Unspecified with the graph
        /// partly built; StopAudio releases it.
        /// </summary>
        private int BuildAudioGraph()
        {
            // Create graph
            m_aGraph = (IGraphBuilder)new FilterGraph();
            m_aMedia = (IMediaControl)m_aGraph;
            // Both casts are interfaces of the same graph object; IBasicAudio later serves
            // SetAudioVolume and GetAudioStatus.
            m_aBasic = (IBasicAudio)m_aGraph;

            // Add capture devices
            GetAudioCaptureFilter(out m_aCapture!, out string _);
            if (m_aCapture == null) return (int)ErrorType.Unspecified;
            m_aGraph.AddFilter(m_aCapture, "Capture");

            // Insert sample grabber
            m_aSample = (IBaseFilter)new SampleGrabber();
            // The grabber stays in the path so RegisterAudioCallback can attach to m_aISample
            // after the graph runs.
            m_aISample = (ISampleGrabber)m_aSample;
            m_aGraph.AddFilter(m_aSample, "Sample");

            // Add renderer device
            GetAudioOutputFilter(out m_aRenderer!);
            if (m_aRenderer == null) return (int)ErrorType.Unspecified;
            m_aGraph.AddFilter(m_aRenderer, "Renderer");

            // Get the sample grabber pins and connections
            IPin pCapture = DsFindPin.ByDirection(m_aCapture, PinDirection.Output, 0)!;
            // DsFindPin with index 0 takes the first pin of the requested direction on each
            // filter.
            IPin pGrabIn = DsFindPin.ByDirection(m_aSample, PinDirection.Input, 0)!;
            m_aGraph.Connect(pCapture, pGrabIn);
            IPin pGrabOut = DsFindPin.ByDirection(m_aSample, PinDirection.Output, 0)!;
            IPin pRender = DsFindPin.ByDirection(m_aRenderer, PinDirection.Input, 0)!;
            m_aGraph.Connect(pGrabOut, pRender);

            return (int)ErrorType.Success;
        }

        /// <summary>
        /// Builds the raw preview graph in m_vGraph. On S2253 the chain is crossbar → capture
        /// filter A → MJPEG decoder → renderer; on S2263 it is capture → AVI decompressor → colour
        /// space converter → renderer. The capture output link uses ConnectDirect with a media type
        /// built here, which holds the pin to the chosen subtype, size and rate; every later link
        /// is negotiated by Connect.
        /// </summary>
        private int BuildPreviewGraph()
        {
            m_vGraph = (IGraphBuilder)new FilterGraph();
            m_vMedia = (IMediaControl)m_vGraph;
            m_vFilt = (IMediaFilter)m_vGraph;

            short bitDepth = 24;
            short uyvyBitDepth = 16;
            // RGB24 buffer size for the MJPEG type, and the UYVY size at two bytes per pixel.
            // Example: 720x480 gives 720*480*24/8 = 1036800 and 720*480*16/8 = 691200.
            int imageSize = m_vWidth * m_vHeight * bitDepth / 8;
            int uyvyRawSize = m_vWidth * m_vHeight * uyvyBitDepth / 8;


            var mjpgSubtype = MediaSubType.MJPG.ToByteArray();
            // Forms the FOURCC for biCompression from the first four bytes of the subtype GUID,
            // least significant first, matching how FOURCC subtypes store the code in their first
            // field.
            int mjpgCode = mjpgSubtype[0] + (mjpgSubtype[1] << 8) + (mjpgSubtype[2] << 16) + (mjpgSubtype[3] << 24);

            // AvgTimePerFrame is in 100 ns units, derived from m_framerate.
            VideoInfoHeader mjpgVideo = new()
            {
                AvgTimePerFrame = 10000000 / m_framerate,
                BmiHeader = new BitmapInfoHeader()
                {
                    Size = Marshal.SizeOf(typeof(BitmapInfoHeader)),
                    Width = m_vWidth,
                    Height = m_vHeight,
                    Planes = 1,
                    BitCount = bitDepth,
                    Compression = mjpgCode,
                    ImageSize = imageSize
                }
            };

            var mjpg = new AMMediaType()
            {
                majorType = MediaType.Video,
                formatType = FormatType.VideoInfo,
                subType = MediaSubType.MJPG,
                formatSize = Marshal.SizeOf<VideoInfoHeader>(mjpgVideo),
                fixedSizeSamples = true,
                sampleSize = imageSize
            };
            // The format block lives in COM task memory so that FreeAMMediaType at the end of the
            // method can release it.
            mjpg.formatPtr = Marshal.AllocCoTaskMem(mjpg.formatSize);
            Marshal.StructureToPtr(mjpgVideo, mjpg.formatPtr, false);

            var uyvySubtype = MediaSubType.UYVY.ToByteArray();
            int uyvyCode = uyvySubtype[0] + (uyvySubtype[1] << 8) + (uyvySubtype[2] << 16) + (uyvySubtype[3] << 24);

            VideoInfoHeader uyvyVideo = new()
            {
                AvgTimePerFrame = 10000000 / m_framerate,
                BmiHeader = new BitmapInfoHeader()
                {
                    Size = Marshal.SizeOf(typeof(BitmapInfoHeader)),
                    Width = m_vWidth,
                    Height = m_vHeight,
                    Planes = 1,
                    BitCount = uyvyBitDepth,
                    Compression = uyvyCode,
                    ImageSize = uyvyRawSize
                }
            };
            var uyvy = new AMMediaType()
            {
                majorType = MediaType.Video,
                formatType = FormatType.VideoInfo,
                subType = MediaSubType.UYVY,
                formatSize = Marshal.SizeOf<VideoInfoHeader>(uyvyVideo),
                fixedSizeSamples = true,
                sampleSize = uyvyRawSize
            };
            uyvy.formatPtr = Marshal.AllocCoTaskMem(uyvy.formatSize);
            Marshal.StructureToPtr(uyvyVideo, uyvy.formatPtr, false);

            // The true flag selects capture filter A on S2253; the returned path is needed to find
            // the matching crossbar.
            GetVideoCaptureFilter(out m_vCapture!, out string devicepath, true);
            if (m_vCapture == null) return (int)ErrorType.Unspecified;
            // The TV standard is applied before the filter is connected.
            m_vAnDec = (IAMAnalogVideoDecoder)m_vCapture;
            m_vAnDec.put_TVFormat((int)m_standard);
            m_vGraph.AddFilter(m_vCapture, "Capture");

            if (m_type == BoardType.S2253)
            {
                // S2253 needs its crossbar in the graph; if it cannot be found the build ends with
                // Unspecified.
                GetCrossbarCaptureFilter(out m_vCrossbar!, devicepath, true);
                if (m_vCrossbar == null) return (int)ErrorType.Unspecified;
                m_vGraph.AddFilter(m_vCrossbar, "Crossbar");

                // Decoder.Microsoft and Decoder.Broadcom select the MJPEG decompressor here; every
                // other member uses LAV without setting a hardware mode.
                if (m_accel == Decoder.Microsoft || m_accel == Decoder.Broadcom)
                {
                    m_vDecoder = (IBaseFilter)new MJPEGDecompressor();
                    m_vGraph.AddFilter(m_vDecoder, "Decoder");
                }
                else
                {
                    m_vDecoder = (IBaseFilter)new LAVVideoDecoder();
                    ILAVVideoSettings extDecoder = (ILAVVideoSettings)m_vDecoder;
                    extDecoder.SetRuntimeConfig(true);
                    extDecoder.SetTrayIcon(false);
                    m_vGraph.AddFilter(m_vDecoder, "Decoder");
                }
            }
            else if (m_type == BoardType.S2263)
            {
                // S2263 raw frames go through the AVI decompressor and then a colour space
                // converter before the renderer.
                m_vDecoder = (IBaseFilter)new AVIDecompressor();
                m_vGraph.AddFilter(m_vDecoder, "Decoder");

                m_colorconv = (IBaseFilter)new ColorSpaceConverter();
                m_vGraph.AddFilter(m_colorconv, "Color Converter");
            }
            AddVideoRenderer();

            if (m_type == BoardType.S2253)
            {
                // Routes crossbar output 0 into capture input 0 so the capture filter has a video
                // source.
                IPin pCrossbarOut = DsFindPin.ByDirection(m_vCrossbar, PinDirection.Output, 0)!;
                IPin pCaptureIn = DsFindPin.ByDirection(m_vCapture, PinDirection.Input, 0)!;
                m_vGraph.Connect(pCrossbarOut, pCaptureIn);
                IPin pCaptureOut = DsFindPin.ByDirection(m_vCapture, PinDirection.Output, 0)!;
                IPin pDecoderIn = DsFindPin.ByDirection(m_vDecoder, PinDirection.Input, 0)!;
                // Forces the capture output to MJPEG at the configured size and rate instead of
                // letting the graph choose.
                m_vGraph.ConnectDirect(pCaptureOut, pDecoderIn, mjpg);
                IPin pDecoderOut = DsFindPin.ByDirection(m_vDecoder, PinDirection.Output, 0)!;
                // EVR and VMR name their first input pin differently, so the pin is looked up by
                // the exact name for the chosen renderer.
                IPin pRendererIn = DsFindPin.ByExactName(m_vRenderer, m_preview == Renderer.Evr ? "EVR Input0" : "VMR Input0")!;
                m_vGraph.Connect(pDecoderOut, pRendererIn);
            }

            else if (m_type == BoardType.S2263)
            {
                IPin pCaptureOut = DsFindPin.ByDirection(m_vCapture, PinDirection.Output, 0)!;
                IPin pDecoderIn = DsFindPin.ByDirection(m_vDecoder, PinDirection.Input, 0)!;
                // Forces the S2263 capture output to UYVY at the preview size.
                m_vGraph.ConnectDirect(pCaptureOut, pDecoderIn, uyvy);
                IPin pDecoderOut = DsFindPin.ByDirection(m_vDecoder, PinDirection.Output, 0)!;
                IPin pConverterIn = DsFindPin.ByDirection(m_colorconv, PinDirection.Input, 0)!;
                m_vGraph.Connect(pDecoderOut, pConverterIn);
                IPin pConverterOut = DsFindPin.ByDirection(m_colorconv, PinDirection.Output, 0)!;
                IPin pRendererIn = DsFindPin.ByExactName(m_vRenderer, m_preview == Renderer.Evr ? "EVR Input0" : "VMR Input0")!;
                m_vGraph.Connect(pConverterOut, pRendererIn);
            }

            // Frees the format blocks; connected pins keep their own copies of the media types.
            DsUtils.FreeAMMediaType(mjpg);
            DsUtils.FreeAMMediaType(uyvy);

            return (int)ErrorType.Success;
        }

        /// <summary>
        /// Builds the decoded preview graph for S2263; other boards return Success without building
        /// anything. The chain is capture output 1 → sample grabber → TS output filter → MPEG-2
        /// demultiplexer → H.264 decoder → renderer, so the grabber sees the stream before it is
        /// demultiplexed.
        /// </summary>
        private int BuildDecodedPreviewGraph()
        {
            int value = (int)ErrorType.Success;

            if (m_type != BoardType.S2263) return value;

            m_vGraph = (IGraphBuilder)new FilterGraph();
            m_vMedia = (IMediaControl)m_vGraph;
            m_vFilt = (IMediaFilter)m_vGraph;

            short bitDepth = 24;
            // Sizes come from m_rWidth and m_rHeight, not from the preview size; 1920x1080 at 24
            // bits gives 6220800.
            int imageSize = m_rWidth * m_rHeight * bitDepth / 8;

            var h264Subtype = MediaSubType.Video.H264.ToByteArray();
            int h264Code = h264Subtype[0] + (h264Subtype[1] << 8) + (h264Subtype[2] << 16) + (h264Subtype[3] << 24);

            // The H.264 type is used both to create the demultiplexer output pin and to force the
            // demultiplexer-to-decoder link.
            VideoInfoHeader h264Video = new()
            {
                AvgTimePerFrame = 10000000 / m_framerate,
                BmiHeader = new BitmapInfoHeader()
                {
                    Size = Marshal.SizeOf(typeof(BitmapInfoHeader)),
                    Width = m_rWidth,
                    Height = m_rHeight,
                    BitCount = bitDepth,
                    Compression = h264Code,
                    ImageSize = imageSize
                }
            };

            var h264 = new AMMediaType()
            {
                majorType = MediaType.Video,
                formatType = FormatType.VideoInfo,
                subType = MediaSubType.Video.H264,
                formatSize = Marshal.SizeOf<VideoInfoHeader>(h264Video),
                fixedSizeSamples = true,
                sampleSize = 0
            };
            h264.formatPtr = Marshal.AllocCoTaskMem(h264.formatSize);
            Marshal.StructureToPtr(h264Video, h264.formatPtr, false);

            var mjpgSubtype = MediaSubType.MJPG.ToByteArray();
            int mjpgCode = mjpgSubtype[0] + (mjpgSubtype[1] << 8) + (mjpgSubtype[2] << 16) + (mjpgSubtype[3] << 24);

            // MJPG type with a fixed 30 fps, used to force the grabber-to-TS-output link.
            VideoInfoHeader mjpgVideo = new()
            {
                AvgTimePerFrame = 10000000 / 30,
                BmiHeader = new BitmapInfoHeader()
                {
                    Size = Marshal.SizeOf(typeof(BitmapInfoHeader)),
                    Width = m_rWidth,
                    Height = m_rHeight,
                    Planes = 1,
                    BitCount = bitDepth,
                    Compression = mjpgCode,
                    ImageSize = imageSize
                }
            };

            var mjpg = new AMMediaType()
            {
                majorType = MediaType.Video,
                formatType = FormatType.VideoInfo,
                subType = MediaSubType.MJPG,
                formatSize = Marshal.SizeOf<VideoInfoHeader>(mjpgVideo),
                fixedSizeSamples = true,
                sampleSize = imageSize
            };
            mjpg.formatPtr = Marshal.AllocCoTaskMem(mjpg.formatSize);
            Marshal.StructureToPtr(mjpgVideo, mjpg.formatPtr, false);

            // S2263 has a single capture filter, so the preview flag is not passed.
            GetVideoCaptureFilter(out m_vCapture!, out string _);
            if (m_vCapture == null) return (int)ErrorType.Unspecified;
            m_vGraph.AddFilter(m_vCapture, "Capture");

            /// Insert sample grabber to dump file
            m_vSample = (IBaseFilter)new SampleGrabber();
            // The grabber is the first filter after the capture pin, so callbacks see each sample
            // before any later filter.
            m_vISample = (ISampleGrabber)m_vSample;
            m_vGraph.AddFilter(m_vSample, "Sample");

            m_tsoutput = (IBaseFilter)new TSOutputFilter();
            m_vGraph.AddFilter(m_tsoutput, "TSOutput");

            m_demux = (IBaseFilter)new MPEG2Demultiplexer();
            // IMpeg2Demultiplexer is kept because the demultiplexer has no output pins until
            // CreateOutputPin adds one below.
            IMpeg2Demultiplexer extDemux = (IMpeg2Demultiplexer)m_demux;
            m_vGraph.AddFilter(m_demux, "Demux");

            // The decoder and renderer are created after m_vGraph exists, because both helpers add
            // to it.
            AddVideoDecoder();
            AddVideoRenderer();

            // Capture output pin index 1 feeds the decoded graphs; BuildRecordGraph uses the same
            // pin for S2263.
            IPin pCapture = DsFindPin.ByDirection(m_vCapture, PinDirection.Output, 1)!;
            IPin pGrabIn = DsFindPin.ByDirection(m_vSample, PinDirection.Input, 0)!;
            m_vGraph.Connect(pCapture, pGrabIn);
            IPin pGrabOut = DsFindPin.ByDirection(m_vSample, PinDirection.Output, 0)!;
            IPin pTsoutIn = DsFindPin.ByDirection(m_tsoutput, PinDirection.Input, 0)!;
            // The grabber output is forced to the MJPG type built above.
            m_vGraph.ConnectDirect(pGrabOut, pTsoutIn, mjpg);
            IPin pTsoutOut = DsFindPin.ByDirection(m_tsoutput, PinDirection.Output, 0)!;
            IPin pDemuxIn = DsFindPin.ByDirection(m_demux, PinDirection.Input, 0)!;
            m_vGraph.Connect(pTsoutOut, pDemuxIn);
            // Creates the demultiplexer's video output with the H.264 type, then maps a single
            // fixed PID to it as an elementary stream, so only that PID's payload reaches the
            // decoder.
            extDemux.CreateOutputPin(h264, "Video", out IPin pDemuxOut);
            ((IMPEG2PIDMap)pDemuxOut).MapPID(1, new int[] { 4113 }, MediaSampleContent.ElementaryStream);
            IPin pDecoderIn = DsFindPin.ByDirection(m_vDecoder, PinDirection.Input, 0)!;
            // The demultiplexer output is joined with ConnectDirect using the same H.264 type it
            // was created with.
            m_vGraph.ConnectDirect(pDemuxOut, pDecoderIn, h264);
            IPin pDecoderOut = DsFindPin.ByDirection(m_vDecoder, PinDirection.Output, 0)!;
            IPin pRendererIn = DsFindPin.ByExactName(m_vRenderer, m_preview == Renderer.Evr ? "EVR Input0" : "VMR Input0")!;
            m_vGraph.Connect(pDecoderOut, pRendererIn);

            // Both format blocks are freed once all connections exist.
            DsUtils.FreeAMMediaType(h264);
            DsUtils.FreeAMMediaType(mjpg);
            return value;
        }

        /// <summary>
        /// Same path as BuildDecodedPreviewGraph, with an infinite tee after the grabber: one tee
        /// output goes to the dump filter that writes the file, the other through TS output,
        /// demultiplexer and decoder to the renderer. Only S2263 builds anything.
        /// StartDecodedRecord applies the file name after this returns, when m_dump exists.
        /// </summary>
        private int BuildDecodedRecordGraph()
        {
            int value = (int)ErrorType.Success;

            if (m_type != BoardType.S2263) return value;

            m_vGraph = (IGraphBuilder)new FilterGraph();
            m_vMedia = (IMediaControl)m_vGraph;
            m_vFilt = (IMediaFilter)m_vGraph;

            short bitDepth = 24;
            int imageSize = m_rWidth * m_rHeight * bitDepth / 8;

            var h264Subtype = MediaSubType.Video.H264.ToByteArray();
            int h264Code = h264Subtype[0] + (h264Subtype[1] << 8) + (h264Subtype[2] << 16) + (h264Subtype[3] << 24);

            VideoInfoHeader h264Video = new()
            {
                AvgTimePerFrame = 10000000 / m_framerate,
                BmiHeader = new BitmapInfoHeader()
                {
                    Size = Marshal.SizeOf(typeof(BitmapInfoHeader)),
                    Width = m_rWidth,
                    Height = m_rHeight,
                    Compression = h264Code,
                    ImageSize = imageSize
                }
            };

            var h264 = new AMMediaType()
            {
                majorType = MediaType.Video,
                formatType = FormatType.VideoInfo,
                subType = MediaSubType.Video.H264,
                formatSize = Marshal.SizeOf<VideoInfoHeader>(h264Video),
                fixedSizeSamples = true,
                sampleSize = 0
            };
            h264.formatPtr = Marshal.AllocCoTaskMem(h264.formatSize);
            Marshal.StructureToPtr(h264Video, h264.formatPtr, false);

            var mjpgSubtype = MediaSubType.MJPG.ToByteArray();
            int mjpgCode = mjpgSubtype[0] + (mjpgSubtype[1] << 8) + (mjpgSubtype[2] << 16) + (mjpgSubtype[3] << 24);

            VideoInfoHeader mjpgVideo = new()
            {
                AvgTimePerFrame = 10000000 / 30,
                BmiHeader = new BitmapInfoHeader()
                {
                    Size = Marshal.SizeOf(typeof(BitmapInfoHeader)),
                    Width = m_rWidth,
                    Height = m_rHeight,
                    Planes = 1,
                    BitCount = bitDepth,
                    Compression = mjpgCode,
                    ImageSize = imageSize
                }
            };

            var mjpg = new AMMediaType()
            {
                majorType = MediaType.Video,
                formatType = FormatType.VideoInfo,
                subType = MediaSubType.MJPG,
                formatSize = Marshal.SizeOf<VideoInfoHeader>(mjpgVideo),
                fixedSizeSamples = true,
                sampleSize = imageSize
            };
            mjpg.formatPtr = Marshal.AllocCoTaskMem(mjpg.formatSize);
            Marshal.StructureToPtr(mjpgVideo, mjpg.formatPtr, false);

            GetVideoCaptureFilter(out m_vCapture!, out string _);
            if (m_vCapture == null) return (int)ErrorType.Unspecified;
            m_vGraph.AddFilter(m_vCapture, "Capture");

            /// Insert sample grabber to dump file
            m_vSample = (IBaseFilter)new SampleGrabber();
            m_vISample = (ISampleGrabber)m_vSample;
            m_vGraph.AddFilter(m_vSample, "Sample");

            m_tsoutput = (IBaseFilter)new TSOutputFilter();
            m_vGraph.AddFilter(m_tsoutput, "TSOutput");

            // The tee sits after the grabber, so the file and the displayed stream receive the
            // same samples the callback sees.
            m_tee = (IBaseFilter)new InfTee();
            m_vGraph.AddFilter(m_tee, "Tee");

            // Dump filter that writes the stream to disk; SetFileName gives it its path through
            // IFileSinkFilter.
            m_dump = (IBaseFilter)new DumpFilter();
            m_vGraph.AddFilter(m_dump, "Dump");

            m_demux = (IBaseFilter)new MPEG2Demultiplexer();
            IMpeg2Demultiplexer extDemux = (IMpeg2Demultiplexer)m_demux;
            m_vGraph.AddFilter(m_demux, "Demux");

            AddVideoDecoder();
            AddVideoRenderer();

            IPin pCapture = DsFindPin.ByDirection(m_vCapture, PinDirection.Output, 1)!;
            IPin pGrabIn = DsFindPin.ByDirection(m_vSample, PinDirection.Input, 0)!;
            m_vGraph.Connect(pCapture, pGrabIn);
            IPin pGrabOut = DsFindPin.ByDirection(m_vSample, PinDirection.Output, 0)!;
            IPin pTeeIn = DsFindPin.ByDirection(m_tee, PinDirection.Input, 0)!;
            m_vGraph.ConnectDirect(pGrabOut, pTeeIn, mjpg);
            // The infinite tee offers a new output pin only after its existing one is connected,
            // so output 1 can be looked up only after output 0 has been joined to the dump filter.
            IPin pTeeOut = DsFindPin.ByDirection(m_tee, PinDirection.Output, 0)!;
            IPin pDumpIn = DsFindPin.ByDirection(m_dump, PinDirection.Input, 0)!;
            m_vGraph.Connect(pTeeOut, pDumpIn);
            IPin pTee2Out = DsFindPin.ByDirection(m_tee, PinDirection.Output, 1)!;
            IPin pTsoutIn = DsFindPin.ByDirection(m_tsoutput, PinDirection.Input, 0)!;
            // The second tee output is forced to the same MJPG type as the tee input.
            m_vGraph.ConnectDirect(pTee2Out, pTsoutIn, mjpg);
            IPin pTsoutOut = DsFindPin.ByDirection(m_tsoutput, PinDirection.Output, 0)!;
            IPin pDemuxIn = DsFindPin.ByDirection(m_demux, PinDirection.Input, 0)!;
            m_vGraph.Connect(pTsoutOut, pDemuxIn);
            extDemux.CreateOutputPin(h264, "Video", out IPin pDemuxOut);
            ((IMPEG2PIDMap)pDemuxOut).MapPID(1, new int[] { 4113 }, MediaSampleContent.ElementaryStream);
            IPin pDecoderIn = DsFindPin.ByDirection(m_vDecoder, PinDirection.Input, 0)!;
            m_vGraph.ConnectDirect(pDemuxOut, pDecoderIn, h264);
            IPin pDecoderOut = DsFindPin.ByDirection(m_vDecoder, PinDirection.Output, 0)!;
            IPin pRendererIn = DsFindPin.ByExactName(m_vRenderer, m_preview == Renderer.Evr ? "EVR Input0" : "VMR Input0")!;
            m_vGraph.Connect(pDecoderOut, pRendererIn);

            DsUtils.FreeAMMediaType(h264);
            DsUtils.FreeAMMediaType(mjpg);
            return value;
        }

        /// <summary>
        /// Builds the record graph in m_rGraph. The source is crossbar → capture filter B on S2253,
        /// or capture output 1 on S2263; it then runs through the sample grabber into the dump
        /// filter writing m_file or, when m_file is empty, a null renderer. S2253 links use the
        /// MediaSubTypeH4ts subtype and S2263 links the MJPG type.
        /// </summary>
        private int BuildRecordGraph()
        {

            m_rGraph = (IGraphBuilder)new FilterGraph();
            m_rMedia = (IMediaControl)m_rGraph;
            m_rFilt = (IMediaFilter)m_rGraph;

            short bitDepth = 24;
            // imageSize at 24 bits per pixel; 720x576 gives 1244160.
            int imageSize = m_rWidth * m_rHeight * bitDepth / 8;

            var s2253Subtype = MediaSubTypeH4ts.ToByteArray();
            // Same FOURCC derivation as in the preview graphs, here from the first four bytes of
            // MediaSubTypeH4ts.
            int s2253Code = s2253Subtype[0] + (s2253Subtype[1] << 8) + (s2253Subtype[2] << 16) + (s2253Subtype[3] << 24);

            VideoInfoHeader s2253Video = new()
            {
                AvgTimePerFrame = 10000000 / m_framerate,
                BmiHeader = new BitmapInfoHeader()
                {
                    Size = Marshal.SizeOf(typeof(BitmapInfoHeader)),
                    Width = m_rWidth,
                    Height = m_rHeight,
                    Planes = 1,
                    BitCount = 24,
                    Compression = s2253Code,
                    ImageSize = imageSize
                }
            };

            // Marked as temporally compressed; no sample size is given.
            var s2253 = new AMMediaType()
            {
                majorType = MediaType.Video,
                formatType = FormatType.VideoInfo,
                subType = MediaSubTypeH4ts,
                formatSize = Marshal.SizeOf<VideoInfoHeader>(s2253Video),
                fixedSizeSamples = true,
                temporalCompression = true
            };
            s2253.formatPtr = Marshal.AllocCoTaskMem(s2253.formatSize);
            Marshal.StructureToPtr(s2253Video, s2253.formatPtr, false);

            var mjpgaSubtype = MediaSubType.MJPG.ToByteArray();
            int mjpgaCode = mjpgaSubtype[0] + (mjpgaSubtype[1] << 8) + (mjpgaSubtype[2] << 16) + (mjpgaSubtype[3] << 24);

            // MJPG type with a fixed 30 fps, used for S2263 links.
            VideoInfoHeader mjpgaVideo = new()
            {
                AvgTimePerFrame = 10000000 / 30,
                BmiHeader = new BitmapInfoHeader()
                {
                    Size = Marshal.SizeOf(typeof(BitmapInfoHeader)),
                    Width = m_rWidth,
                    Height = m_rHeight,
                    Planes = 1,
                    BitCount = 24,
                    Compression = mjpgaCode,
                    ImageSize = imageSize
                }
            };

            var mjpga = new AMMediaType()
            {
                majorType = MediaType.Video,
                formatType = FormatType.VideoInfo,
                subType = MediaSubType.MJPG,
                formatSize = Marshal.SizeOf<VideoInfoHeader>(mjpgaVideo),
                fixedSizeSamples = true,
                sampleSize = imageSize
            };
            mjpga.formatPtr = Marshal.AllocCoTaskMem(mjpga.formatSize);
            Marshal.StructureToPtr(mjpgaVideo, mjpga.formatPtr, false);

            /// Add capture filters
            GetVideoCaptureFilter(out m_rCapture!, out string devicepath);
            if (m_rCapture == null) return (int)ErrorType.Unspecified;
            // The record capture filter gets the TV standard before it joins any link.
            m_rAnDec = (IAMAnalogVideoDecoder)m_rCapture;
            m_rAnDec.put_TVFormat((int)m_standard);
            m_rGraph.AddFilter(m_rCapture, "Capture");

            if (m_type == BoardType.S2253)
            {
                // The record crossbar is the second match for this device path.
                GetCrossbarCaptureFilter(out m_rCrossbar!, devicepath);
                if (m_rCrossbar == null) return (int)ErrorType.Unspecified;
                m_rGraph.AddFilter(m_rCrossbar, "Crossbar");
            }

            /// Insert sample grabber to dump file
            m_rSample = (IBaseFilter)new SampleGrabber();
            m_rISample = (ISampleGrabber)m_rSample;
            m_rGraph.AddFilter(m_rSample, "Sample");

            // An empty path still yields a runnable graph: samples pass through the grabber and
            // end in the null renderer.
            if (m_file == "")
            {
                m_null = (IBaseFilter)new NullRenderer();
                m_rGraph.AddFilter(m_null, "Null");
            }
            else
            {
                /// Insert the file writer
                m_dump = (IBaseFilter)new DumpFilter();
                m_rGraph.AddFilter(m_dump, "Dump");
            }

            /// Connect everything together
            if (m_type == BoardType.S2253)
            {
                // Two crossbar outputs feed the two capture inputs, index 0 to 0 and 1 to 1.
                IPin pCrossbarOut = DsFindPin.ByDirection(m_rCrossbar, PinDirection.Output, 0)!;
                IPin pCaptureIn = DsFindPin.ByDirection(m_rCapture, PinDirection.Input, 0)!;
                m_rGraph.Connect(pCrossbarOut, pCaptureIn);

                pCrossbarOut = DsFindPin.ByDirection(m_rCrossbar, PinDirection.Output, 1)!;
                pCaptureIn = DsFindPin.ByDirection(m_rCapture, PinDirection.Input, 1)!;
                m_rGraph.Connect(pCrossbarOut, pCaptureIn);
            }
            // S2263 records from output pin 1, S2253 from output pin 0.
            IPin pCaptureOut = DsFindPin.ByDirection(m_rCapture, PinDirection.Output, m_type == BoardType.S2263 ? 1 : 0)!;
            IPin pGrabIn = DsFindPin.ByDirection(m_rSample, PinDirection.Input, 0)!;
            // Both sides of the grabber are forced to the same board-specific type, so the grabber
            // cannot negotiate a different format.
            m_rGraph.ConnectDirect(pCaptureOut, pGrabIn, m_type == BoardType.S2253 ? s2253 : mjpga);
            IPin pGrabOut = DsFindPin.ByDirection(m_rSample, PinDirection.Output, 0)!;
            if (m_file == "")
            {
                IPin pNullIn = DsFindPin.ByDirection(m_null, PinDirection.Input, 0)!;
                m_rGraph.ConnectDirect(pGrabOut, pNullIn, m_type == BoardType.S2253 ? s2253 : mjpga);
            }
            else
            {
                IPin pDumpIn = DsFindPin.ByDirection(m_dump, PinDirection.Input, 0)!;
                m_rGraph.ConnectDirect(pGrabOut, pDumpIn, m_type == BoardType.S2253 ? s2253 : mjpga);
            }

            // Both types are freed even though only one of them was used for connections.
            DsUtils.FreeAMMediaType(s2253);
            DsUtils.FreeAMMediaType(mjpga);
            return (int)ErrorType.Success;
        }

        private void DestroySettingsGraph()
        {
            // The filter is removed from the graph before either object is released.
            m_sGraph?.RemoveFilter(m_sCapture);
            if (m_sCapture != null) Marshal.ReleaseComObject(m_sCapture);
            m_sCapture = null;
            m_sProcess = null;
            m_s2253Cfg = null;
            // With m_sGraph null again, the next setting call rebuilds the graph.
            if (m_sGraph != null) Marshal.ReleaseComObject(m_sGraph);
            m_sGraph = null;
        }

        /// <summary>
        /// Binds the preview-side capture filter (A on S2253) into a graph of its own that no
        /// method here runs, so settings can be read or written whether or not preview or record
        /// graphs exist. The filter's device path goes to m_captureUvc for Open. If binding fails,
        /// m_sGraph stays null and each later setting call tries again.
        /// </summary>
        private void BuildSettingsGraph()
        {

            GetVideoCaptureFilter(out m_sCapture!, out m_captureUvc!, true);
            if (m_sCapture == null) return;

            m_sGraph = (IGraphBuilder)new FilterGraph();
            // The IS2253Cfg cast is done only on S2253; on S2263 m_s2253Cfg stays null, so every
            // S2253 helper returns Unspecified.
            if (m_type == BoardType.S2253)
                m_s2253Cfg = (IS2253Cfg)m_sCapture;
            m_sGraph.AddFilter(m_sCapture, "Capture");
        }

        /// <summary>
        /// Every S2253 helper below follows the same pattern. It builds the settings graph on first
        /// use, calls the driver interface inside m_s2253CfgLock, and returns its HRESULT, or
        /// Unspecified when no IS2253Cfg exists; here val stays 0 in that case.
        /// </summary>
        private int GetS2253Bitrate(out int val)
        {
            val = 0;
            if (m_sGraph == null) BuildSettingsGraph();
            int value;
            if (m_s2253Cfg != null)
            {
                lock (m_s2253CfgLock)
                    value = m_s2253Cfg!.GetBitrate(out val);
            }
            else
                return (int)ErrorType.Unspecified;
            return value;
        }

        /// <summary>
        /// Passes the bitrate unchanged to the driver; no range check is done here.
        /// </summary>
        private int SetS2253Bitrate(int val)
        {
            if (m_sGraph == null) BuildSettingsGraph();
            int value;
            if (m_s2253Cfg != null)
            {
                lock (m_s2253CfgLock)
                    value = m_s2253Cfg!.SetBitrate(val);
            }
            else
                return (int)ErrorType.Unspecified;
            return value;
        }

        /// <summary>
        /// The time stamp is passed by reference as a marshalled TimeStamp struct.
        /// </summary>
        private int SetS2253Clock(ref TimeStamp clock)
        {
            if (m_sGraph == null) BuildSettingsGraph();
            int value;
            if (m_s2253Cfg != null)
            {
                lock (m_s2253CfgLock)
                    value = m_s2253Cfg!.SetClock(ref clock);
            }
            else
                return (int)ErrorType.Unspecified;
            return value;
        }

        /// <summary>
        /// Fills osd from the driver while holding the lock.
        /// </summary>
        private int GetS2253Osd(ref S2253Osd osd)
        {
            if (m_sGraph == null) BuildSettingsGraph();
            int value;
            if (m_s2253Cfg != null)
            {
                lock (m_s2253CfgLock)
                    value = m_s2253Cfg!.GetOsd(ref osd);
            }
            else
                return (int)ErrorType.Unspecified;
            return value;
        }

        /// <summary>
        /// SetOsd receives the whole S2253Osd struct, including its fixed 160-character text field.
        /// </summary>
        private int SetS2253Osd(ref S2253Osd osd)
        {
            if (m_sGraph == null)
                BuildSettingsGraph();
            int value;
            if (m_s2253Cfg != null)
            {
                lock (m_s2253CfgLock)
                    value = m_s2253Cfg!.SetOsd(ref osd);
            }
            else
                return (int)ErrorType.Unspecified;
            return value;
        }

        /// <summary>
        /// data is marshalled as a byte array after the header struct, and ovl.length gives the
        /// size of the data that follows.
        /// </summary>
        private int SetS2253Ovl(ref S2253Ovl ovl, byte[]? data)
        {
            if (m_sGraph == null) BuildSettingsGraph();
            int value;
            if (m_s2253Cfg != null)
            {
                lock (m_s2253CfgLock)
                    value = m_s2253Cfg!.SetOverlayImage(ref ovl, data!);
            }
            else
                return (int)ErrorType.Unspecified;
            return value;
        }

        /// <summary>
        /// The ordinal of param is the driver parameter id.
        /// </summary>
        private int GetS2253Param(S2253Parameters param, out int val)
        {
            val = 0;
            if (m_sGraph == null)
                BuildSettingsGraph();
            int value;
            if (m_s2253Cfg != null)
            {
                lock (m_s2253CfgLock)
                    value = m_s2253Cfg!.GetParam((int)param, out val);
            }
            else
                return (int)ErrorType.Unspecified;
            return value;
        }

        /// <summary>
        /// Writes one driver parameter by id and returns the driver's HRESULT as the status.
        /// </summary>
        private int SetS2253Param(S2253Parameters param, int val)
        {
            if (m_sGraph == null) BuildSettingsGraph();
            int value;
            if (m_s2253Cfg != null)
            {
                lock (m_s2253CfgLock)
                    value = m_s2253Cfg!.SetParam((int)param, val);
            }
            else
                return (int)ErrorType.Unspecified;
            return value;
        }

        /// <summary>
        /// The caller's array is filled in place with UTF-16 code units, as GetSerialNumber
        /// declares.
        /// </summary>
        private int GetS2253SerialNumber(ref byte[] serial)
        {
            if (m_sGraph == null)
                BuildSettingsGraph();
            int value;
            if (m_s2253Cfg != null)
            {
                lock (m_s2253CfgLock)
                    value = m_s2253Cfg!.GetSerialNumber(serial);
            }
            else
                return (int)ErrorType.Unspecified;
            return value;
        }

        /// <summary>
        /// idx is passed through unchanged; SetAudioMode always passes 1.
        /// </summary>
        private int SetS2253TsAudio(int idx, AudioMode aud)
        {
            if (m_sGraph == null)
                BuildSettingsGraph();
            int value;
            if (m_s2253Cfg != null)
            {
                lock (m_s2253CfgLock)
                    value = m_s2253Cfg!.SetTsAudio(idx, aud);
            }
            else
                return (int)ErrorType.Unspecified;
            return value;
        }

        /// <summary>
        /// Finds the WinUSB interface path of the same physical board as a DirectShow device path.
        /// The moniker prefix is stripped from DevicePath in place. Present interfaces of
        /// InterfaceGuid are enumerated through SetupAPI, and each is compared character by
        /// character with DevicePath up to the '&amp;0000#' marker, skipping the last digit of the
        /// '&amp;mi_00' interface number. Example: ...&amp;mi_00#... and ...&amp;mi_01#... match.
        /// If enumeration runs out, the method returns false with WinusbPath null.
        /// </summary>
        private bool GetWinusbPath(Guid InterfaceGuid, ref string? DevicePath, out string? WinusbPath)
        {
            DevicePath = DevicePath!.Replace(@"@device:pnp:", string.Empty);
            WinusbPath = null;
            bool success = false;

            int requiredSize = 0;

            WinUSBNative.DEVICE_INTERFACE_DATA deviceInterfaceData = default;
            WinUSBNative.DEVICE_INTERFACE_DETAIL_DATA deviceInterfaceDetailData = default;

            string? devicePath;

            nint hwDeviceInfo = WinUSBNative.SetupDiGetClassDevs(ref InterfaceGuid, null, IntPtr.Zero, WinUSBNative.DEVICE_FLAGS.DIGCF_PRESENT | WinUSBNative.DEVICE_FLAGS.DIGCF_DEVICEINTERFACE);
            // No device information set means no interface of that class is present.
            if (hwDeviceInfo == IntPtr.Zero) return success;

            int i = 0;
            while (true)
            {
                // cbSize must be set before each enumeration call, as SetupAPI requires.
                deviceInterfaceData.CbSize = Marshal.SizeOf(typeof(WinUSBNative.DEVICE_INTERFACE_DATA));
                // Returns false once index i passes the last interface; the information set is
                // destroyed before leaving.
                success = WinUSBNative.SetupDiEnumDeviceInterfaces(hwDeviceInfo, IntPtr.Zero, ref InterfaceGuid, i, ref deviceInterfaceData);
                if (!success)
                {
                    WinUSBNative.SetupDiDestroyDeviceInfoList(hwDeviceInfo);
                    return false;
                }

                // This first call passes no buffer, only to learn requiredSize for the detail
                // data.
                WinUSBNative.SetupDiGetDeviceInterfaceDetail(hwDeviceInfo, ref deviceInterfaceData, IntPtr.Zero, 0, ref requiredSize, IntPtr.Zero);
                nint detailDataBuffer = Marshal.AllocHGlobal(requiredSize);

                try
                {
                    // The detail struct's cbSize must be the size of its fixed part as native code
                    // sees it, not the buffer size: 4 bytes plus one character on 32-bit, and 8 on
                    // 64-bit because of alignment.
                    if (IntPtr.Size == 4)
                    {
                        // For 32 bit operating systems.
                        Marshal.WriteInt32(detailDataBuffer, 4 + Marshal.SystemDefaultCharSize);
                    }
                    else
                    {
                        // For 64 bit operating systems.
                        Marshal.WriteInt32(detailDataBuffer, 8);
                    }

                    deviceInterfaceDetailData.CbSize = Marshal.SizeOf(typeof(WinUSBNative.DEVICE_INTERFACE_DETAIL_DATA));
                    // The second call fills the allocated buffer with the detail data.
                    success = WinUSBNative.SetupDiGetDeviceInterfaceDetail(hwDeviceInfo, ref deviceInterfaceData, detailDataBuffer, requiredSize, ref requiredSize, IntPtr.Zero);

                    // The path string starts right after the 4-byte cbSize field.
                    devicePath = Marshal.PtrToStringAuto(detailDataBuffer + 4);

                    if (success)
                    {
                        bool matched = true;
                        // Both markers must be present in the capture path; otherwise this
                        // interface is skipped and the loop moves on.
                        int minusIndex = DevicePath.IndexOf(@"&mi_00#");
                        int andIndex = DevicePath.IndexOf(@"&0000#");
                        if (minusIndex != -1 && andIndex != -1)
                        {
                            // minusIndex moves onto the second digit after '&mi_', the one
                            // position allowed to differ. andIndex moves onto the last '0' of
                            // '&0000', so the comparison stops just before it.
                            minusIndex += 5;
                            andIndex += 4;
                            for (int j = 0; j < andIndex; j++)
                            {
                                // Any differing character other than the interface digit rejects
                                // this candidate.
                                if (devicePath[j] != DevicePath[j] && j != minusIndex)
                                    matched = false;
                            }
                            // A match leaves devicePath holding this interface's path; the finally
                            // block still frees the buffer before the loop exits.
                            if (matched)
                            {
                                break;
                            }
                        }
                    }
                }
                finally
                {
                    if (detailDataBuffer != IntPtr.Zero)
                    {
                        Marshal.FreeHGlobal(detailDataBuffer);
                    }
                }
                ++i;
            }
            WinusbPath = string.Copy(devicePath);
            return success;
        }

        /// <summary>
        /// Reads up to len bytes from a fixed bulk input pipe into data, synchronously. A closed or
        /// invalid handle first calls Open; an Open failure or any exception returns Unspecified.
        /// </summary>
        private int SendBulkIn(WinUSBHandle handle, byte[] data, uint len)
        {
            try
            {
                if (handle.IsClosed || handle.IsInvalid)
                    if (Open() < 0) return (int)ErrorType.Unspecified;
                uint b = 0;

                // b receives the number of bytes actually read but is not returned; success only
                // means the read completed.
                if (WinUSBNative.WinUsb_ReadPipe(handle, 0x84, data, len, ref b, IntPtr.Zero))
                    return (int)ErrorType.Success;
                return (int)ErrorType.Unspecified;

            }
            catch (Exception)
            {
                return (int)ErrorType.Unspecified;
            }
        }

        /// <summary>
        /// Writes len bytes of data to a fixed bulk output pipe; OverlayData uses it for S2263
        /// overlay and text messages. The handle check and error mapping are the same as in
        /// SendBulkIn.
        /// </summary>
        private int SendBulkOut(WinUSBHandle handle, byte[] data, uint len)
        {
            try
            {
                if (handle.IsClosed || handle.IsInvalid)
                    if (Open() < 0) return (int)ErrorType.Unspecified;
                uint b = 0;

                if (WinUSBNative.WinUsb_WritePipe(handle, 0x01, data, len, ref b, IntPtr.Zero) == true)
                    return (int)ErrorType.Success;
                return (int)ErrorType.Unspecified;
            }
            catch (Exception)
            {
                return (int)ErrorType.Unspecified;
            }
        }

        /// <summary>
        /// Asks the settings graph to post mNotifyMsg to hNotifyApp whenever it queues an event, so
        /// the window can then call DeviceRemoval to drain the queue.
        /// </summary>
        private void SetNotify(nint hNotifyApp, int mNotifyMsg)
        {
            if (m_sGraph == null)
                BuildSettingsGraph();
            // The cast succeeds because the filter graph object implements IMediaEventEx.
            IMediaEventEx? ext = (IMediaEventEx)m_sGraph!;
            ext!.SetNotifyWindow(hNotifyApp, mNotifyMsg, IntPtr.Zero);
        }

        /// <summary>
        /// Get and Put Extension Unit Control
        /// </summary>
        /// <param name="write">Read or write condition</param>
        /// <param name="id">Identifier for setting</param>
        /// <param name="value">Reference to setting value</param>
        /// <param name="size">Size of buffer for this operation, 10 bytes by definition</param>
        /// <returns>Status 0 is OK</returns>
        private int ExtensionUnitControl(bool write, int id, ref byte[] value, int size = 10)
        {
            // Zeroed KS node property; Set, Id, Flags and Node are filled in below before each
            // call.
            KspNode node = default;

            /// If the graph was not yet started start it
            if (m_sGraph == null) BuildSettingsGraph();

            /// Locate Kernel Streaming (KS) control
            if (m_ksControl == null)
            {
                /// If not previously created
                IKsTopologyInfo? ksinfo = (IKsTopologyInfo)m_sCapture!;
                if (ksinfo == null) return (int)ErrorType.Unspecified;

                /// Find Non-Standard Extension Unit call
                int hr = ksinfo!.get_NumNodes(out int numNodes);
                if (hr < 0) return hr;
                // Takes the first node whose type is DeviceSpecific and caches a control on it;
                // the search runs only while m_ksControl is null.
                for (int i = 0; i < numNodes; i++)
                {
                    ksinfo.get_NodeType(i, out Guid type);
                    if (type == DeviceSpecific)
                    {
                        hr = ksinfo.CreateNodeInstance(i, typeof(IKsControl).GUID, out object o);
                        if (hr < 0) return hr;
                        m_ksControl = (IKsControl)o;
                        m_nodeId = i;
                        break;
                    }
                }
            }
            // If no device-specific node was found, nothing is sent and Success is returned.
            if (m_ksControl != null)
            {
                // command actual access
                // Set up a control and then call KsProperty.
                int length = write ? size : 10;
                int retval = 0;

                node.Property.Set = ExtensionUnit2263;
                node.Property.Id = id;
                // KSPROPERTY_TYPE_SET or KSPROPERTY_TYPE_GET combined with KSPROPERTY_TYPE_TOPOLOGY
                node.Property.Flags = (write ? 2 : 1) | 0x10000000;
                node.Node = m_nodeId;
                node.Reserved = 0;

                IntPtr ptr = IntPtr.Zero;
                try
                {
                    if (!write)
                    {
                        // On the read path, a call with no buffer asks the driver for the property
                        // size, written into length.
                        m_ksControl.KsProperty(ref node, Marshal.SizeOf<KspNode>(node), IntPtr.Zero, 0, ref length);
                    }
                    // The buffer is unmanaged so the driver can write into it during KsProperty.
                    ptr = Marshal.AllocHGlobal(length);
                    if (write)
                    {
                        // For writes, the whole value array is copied in before the set request.
                        Marshal.Copy(value, 0, ptr, value.Length);
                    }
                    int tries = 0;
                    /// Try this command up to 20 times before giving up
                    do
                    {
                        // The same request is repeated while the call returns a positive status;
                        // zero or a negative error ends the loop.
                        retval = m_ksControl.KsProperty(ref node, Marshal.SizeOf<KspNode>(node),
                                                        ptr, length, ref length);
                    } while (++tries <= 20 && retval > 0);

                    // A negative HRESULT, or a positive status still present after the retries, is
                    // returned to the caller as is.
                    if (retval < 0 || tries > 20)
                        return retval;
                    if (!write)
                    {
                        // value is resized to the number of bytes the driver returned before they
                        // are copied out.
                        Array.Resize(ref value, length);
                        Marshal.Copy(ptr, value, 0, length);
                    }
                }
                catch (Exception)
                {
                }
                finally
                {
                    // The unmanaged buffer is freed on every path, including the early return
                    // after the retry check.
                    if (ptr != IntPtr.Zero)
                        Marshal.FreeHGlobal(ptr);
                }
            }
            return (int)ErrorType.Success;
        }
        /// <summary>
        /// Reads a control block and gathers up to four bytes from offset index, least significant
        /// first, into value. It then masks the result and shifts it right until the mask's lowest
        /// set bit reaches bit 0. Example: mask 0x30 with byte 0x25 gives 0x25 &amp; 0x30 = 0x20,
        /// which four shifts turn into 2.
        /// </summary>
        private int GetExtensionUnitControl(S2263XUControls id, int index, out int value, uint mask = 0xFFFFFFFF)
        {
            value = 0;
            byte[] data = null!;
            try
            {
                int hr = ExtensionUnitControl(false, (int)id, ref data, 10);
                if (hr < 0) return hr;

                int i = 0;
                // The loop stops at the end of the block, so near the end fewer than four bytes
                // are read; offset 8 of a 10-byte block gathers two.
                while (i < (data.Length - index > 4 ? 4 : data.Length - index))
                {
                    // Byte i lands at bit 8*i, so a fourth byte fills the sign bit.
                    value |= data[index + i] << (i * 8);
                    i++;
                }
                value &= (int)mask;
                int j;
                // With the default all-ones mask, bit 0 is set and no shift happens.
                for (j = 0; ((int)mask & (1 << j)) == 0; j++) value >>= 1;
            }
            catch (Exception)
            {
            }
            return (int)ErrorType.Success;
        }

        /// <summary>
        /// Read-modify-write of a single field. The block is read, value is shifted left to the
        /// mask's lowest set bit and masked, the masked bits of up to four bytes at index are
        /// cleared and refilled, and the whole block is written back with the other fields intact.
        /// Example: SetH264Profile(High) gives 3, mask 0x30 shifts it to 0x30, and only bits 4-5 of
        /// byte 4 change, so the level nibble and rate-mode bits keep their values.
        /// </summary>
        private int SetExtensionUnitControl(S2263XUControls id, int index, int value, uint mask = 0xFFFFFFFF)
        {
            byte[] data = null!;
            int status = 0;
            try
            {
                // The current block is read first so that neighbouring fields in it are preserved.
                status = ExtensionUnitControl(false, (int)id, ref data, 10);
                if (status < 0) return status;

                // Left shift value by number of empty bits in mask LSB
                int i;
                for (i = 0; ((int)mask & (1 << i)) == 0; i++)
                    value <<= 1;
                // Mask value
                value &= (int)mask;
                i = 0;
                // Fill in the value
                while (i < (data.Length - index > 4 ? 4 : data.Length - index))
                {
                    // Clears the field's bits in this byte, then ORs in the matching byte of the
                    // shifted value.
                    data[index + i] &= (byte)~(((int)mask >> (i * 8)) & 0xFF);
                    data[index + i] |= (byte)((value >> (i * 8)) & 0xFF);
                    i++;
                }
                // Writes the full block back.
                status = ExtensionUnitControl(true, (int)id, ref data, 10);

            }
            catch (Exception)
            {
                return (int)ErrorType.Unspecified;
            }
            return status;
        }

        /// <summary>
        /// Walks the capture filter's topology for VideoSelector nodes. On write it checks input
        /// against the source count and sets the source node id; on read it stores the current
        /// source id in input. Each node object is released before moving on. When no selector node
        /// exists, input is unchanged and Success is returned.
        /// </summary>
        private int ExtensionUnitSelector(bool write, ref int input)
        {
            IKsTopologyInfo? ksInfo = null;
            ISelector? sel = null;

            // If the graph was not yet started start it
            if (m_sGraph == null) BuildSettingsGraph();

            // If not previously created
            ksInfo = (IKsTopologyInfo)m_sCapture!;
            if (ksInfo == null) return (int)ErrorType.Unspecified;

            try
            {
                // Find Non-Standard Extension Unit call
                int hr = ksInfo!.get_NumNodes(out int numNodes);
                if (hr < 0) return hr;
                for (int i = 0; i < numNodes; i++)
                {
                    ksInfo.get_NodeType(i, out Guid type);
                    if (type == VideoSelector)
                    {
                        hr = ksInfo.CreateNodeInstance(i, typeof(ISelector).GUID, out object o);
                        if (hr < 0) return hr;
                        sel = (ISelector)o;
                        try
                        {
                            if (write)
                            {
                                hr = sel.get_NumSources(out int maxsrc);
                                if (hr < 0) return hr;
                                // An input larger than the reported source count is refused; an
                                // input equal to the count is accepted.
                                if (maxsrc < input)
                                    return (int)ErrorType.Unspecified;
                                hr = sel.put_SourceNodeId(input);
                                if (hr < 0) return hr;
                            }
                            else
                            {
                                hr = sel.get_SourceNodeId(out int id);
                                if (hr < 0) return hr;
                                input = id;
                            }
                        }
                        finally
                        {
                            Marshal.ReleaseComObject(sel!);
                            Marshal.ReleaseComObject(o);
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
            return (int)ErrorType.Success;
        }

        /// <summary>
        /// Get and Put Audio/Video parameters using standard method
        /// </summary>
        /// <param name="write">Read or write condition</param>
        /// <param name="prop">DirectShow ProcAmp property type</param>
        /// <param name="level">Reference to procamp setting value</param>
        /// <returns>Status 0 is OK</returns>
        private int AMProcAmpProperty(bool write, VideoProcAmpProperty prop, ref int level)
        {
            /// If graph not built its too late now
            if (m_sGraph == null) BuildSettingsGraph();
            // IAMVideoProcAmp is cast once from the settings capture filter and then reused.
            if (m_sProcess == null) m_sProcess = (IAMVideoProcAmp)m_sCapture!;
            // Writes always use the Manual flag; reads discard the returned flags.
            if (write)
                return m_sProcess.Set(prop, level, VideoProcAmpFlags.Manual);
            else
                return m_sProcess.Get(prop, out level, out VideoProcAmpFlags flag);
        }
        #region Public Methods

        /// <summary>
        /// Writes the FW_UPLOAD command code into the S2263 command control; S2253 returns
        /// Unspecified.
        /// </summary>
        public int FirmwareUpdateMode()
        {
            if (m_type == BoardType.S2263)
                return SetExtensionUnitControl(S2263XUControls.XU_COMMAND, 0, (int)S2263XUCommands.XU_COMMAND_FW_UPLOAD);
            else
                return (int)ErrorType.Unspecified;
        }

        /// <summary>
        /// S2253 reboots through a driver parameter and S2263 through the command control; any
        /// other board gets Unspecified.
        /// </summary>
        public int RebootEncoder()
        {
            if (m_type == BoardType.S2253)
                return SetS2253Param(S2253Parameters.S2253_SYSTEM_REBOOT, 1);
            else if (m_type == BoardType.S2263)
                return SetExtensionUnitControl(S2263XUControls.XU_COMMAND, 0, (int)S2263XUCommands.XU_COMMAND_REBOOT);
            return (int)ErrorType.Unspecified;
        }

        /// <summary>
        /// Dispose of class
        /// </summary>
        public void Close()
        {
            // The settings graph is released for either board; it is rebuilt on the next setting
            // call.
            DestroySettingsGraph();
            // S2253 has no WinUSB connection, so it stops here.
            if (m_type != BoardType.S2263) return;
            m_winusb?.Dispose();
        }

        /// <summary>
        /// Drains the settings graph's event queue, waiting up to 20 ms per event and freeing each
        /// event's parameters. Returns true at the first completion, error-abort or device-lost
        /// event, and false once GetEvent returns anything other than S_OK, such as a timeout on an
        /// empty queue.
        /// </summary>
        public bool DeviceRemoval()
        {
            if (m_sGraph == null) BuildSettingsGraph();
            IMediaEventEx ext = (IMediaEventEx)m_sGraph!;
            int hr = WinSDK.S_OK;
            while (hr == WinSDK.S_OK)
            {
                hr = ext.GetEvent(out EventCode eventCode, out nint l1, out nint l2, 20);
                if (hr == WinSDK.S_OK)
                {
                    // Each event's parameters are freed before its code is inspected.
                    hr = ext.FreeEventParams(eventCode, l1, l2);
                    if (eventCode == EventCode.Complete)
                        return true;
                    if (eventCode == EventCode.ErrorAbort)
                        return true;
                    if (eventCode == EventCode.DeviceLost)
                        return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Create and store USB2 device file names
        /// </summary>
        /// <returns>Status 0 is OK</returns>
        public int Open()
        {
            // The settings graph is built first because it supplies m_captureUvc; S2253 needs no
            // WinUSB, so it stops here with Success.
            if (m_sGraph == null) BuildSettingsGraph();
            if (m_type != BoardType.S2263) return (int)ErrorType.Success;

            if (m_captureUvc == null) return (int)ErrorType.Unspecified;
            // Passing m_captureUvc by reference strips its moniker prefix in place.
            if (!GetWinusbPath(OsrDeviceInterface, ref m_captureUvc, out m_captureUsb!))
                return (int)ErrorType.Unspecified;
            // The WinUSB connection is created only after a matching path has been found.
            m_winusb = new WinUSB(m_captureUsb);
            return (int)ErrorType.Success;
        }

        public void SetRemoveMsg(IntPtr messageHwnd, int removeMsg)
        {
            // Only the settings graph's events are routed, and those are the ones DeviceRemoval
            // reads.
            SetNotify(messageHwnd, removeMsg);
        }

        /// <summary>
        /// Set the system time for S2253 or create and embed time stamp for S2263
        /// </summary>
        /// <param name="utc">False for localtime and true for UTC</param>
        /// <returns>Status 0 OK</returns>
        public int SetClock(bool utc = false)
        {
            // Whole seconds since the Unix epoch in UTC or local time; Convert.ToUInt64 rounds to
            // the nearest second, and usec stays 0.
            TimeSpan ts = (utc ? DateTime.UtcNow : DateTime.Now) - new DateTime(1970, 1, 1);
            TimeStamp ts3 = new()
            {
                sec = Convert.ToUInt64(ts.TotalSeconds)
            };

            switch (m_type)
            {
                case BoardType.S2253:
                    // This check runs before SetS2253Clock could build the settings graph, so on
                    // S2253 the clock is set only if an earlier settings call already created
                    // IS2253Cfg.
                    if (m_s2253Cfg != null)
                        return SetS2253Clock(ref ts3);
                    else
                        return (int)ErrorType.Unspecified;
                case BoardType.S2263:
                    // S2263 receives the time as overlay data: the tag TIME followed by the raw
                    // TimeStamp bytes, sent on stream 0, channel 0. TimeStamp marshals to 16 bytes
                    // (8 + 4, padded to 8-byte alignment), so the payload is 20 bytes.
                    int size = Marshal.SizeOf(typeof(TimeStamp));
                    IntPtr pos = Marshal.AllocHGlobal(size);
                    try
                    {
                        Marshal.StructureToPtr(ts3, pos, false);
                        byte[] data = new byte[4 + size];
                        data[0] = (byte)'T';
                        data[1] = (byte)'I';
                        data[2] = (byte)'M';
                        data[3] = (byte)'E';
                        Marshal.Copy(pos, data, 4, size);
                        return OverlayData(data, 4 + size, 0, 0, 0, 0, 0);
                    }
                    finally
                    {
                        if (pos != IntPtr.Zero)
                            Marshal.FreeHGlobal(pos);
                    }
                default:
                    return (int)ErrorType.Unspecified;
            }
        }
        /// <summary>
        /// Repaint video preview control
        /// </summary>
        /// <returns>Status 0 OK</returns>
        public int RepaintPreview(IntPtr handle = default)
        {
            // A non-zero handle replaces the remembered one; zero reuses it.
            if (handle != IntPtr.Zero) m_handle = handle;
            // Repainting needs a built renderer, so it is refused until a video graph runs.
            if (!m_videoRunning) return (int)ErrorType.NotRunning;
            int retval = (int)ErrorType.Unspecified;
            switch (m_preview)
            {
                case Renderer.Vmr7:
                    // In windowless mode the VMR draws only into the clipping window, which is set
                    // here on every repaint; the repaint gets a DC for the same window.
                    retval = m_vV7Ctrl!.SetVideoClippingWindow(m_handle);
                    m_vV7Ctrl!.RepaintVideo(m_handle, new ManagedDC(m_handle).pointer);
                    break;
                case Renderer.Vmr9:
                    retval = m_vV9Ctrl!.SetVideoClippingWindow(m_handle);
                    m_vV9Ctrl!.RepaintVideo(m_handle, new ManagedDC(m_handle).pointer);
                    break;
                case Renderer.Evr:
                    // EVR output window doesn't redraw itself, so it needs to be repainted explicitly,
                    // or parent form will show a black surface
                    retval = m_vMfCtrl!.SetVideoWindow(m_handle);
                    m_vMfCtrl!.RepaintVideo();
                    break;
            }
            return retval;
        }

        /// <summary>
        /// Resize video preview control
        /// </summary>
        /// <param name="rect">New bounding rectangle</param>
        /// <returns>Status 0 OK</returns>
        public int ResizePreview(DsRect rect)
        {
            if (!m_videoRunning) return (int)ErrorType.NotRunning;
            switch (m_preview)
            {
                case Renderer.Vmr7:
                    // Passing no source rectangle changes only the destination rectangle within
                    // the window.
                    return m_vV7Ctrl!.SetVideoPosition(null!, rect);
                case Renderer.Vmr9:
                    return m_vV9Ctrl!.SetVideoPosition(null!, rect);
                case Renderer.Evr:
                    return m_vMfCtrl!.SetVideoPosition(null!, rect);
                default:
                    return (int)ErrorType.Unspecified;
            }
        }

        /// <summary>
        /// Get the current preview image
        /// </summary>
        /// <param name="data">Reference to buffer where image is to be stored</param>
        /// <param name="size">Size of the image copied to the buffer</param>
        /// <returns>Status 0 is OK</returns>
        public int TakeSnapshot(ref byte[] data, ref int size)
        {
            int hr = (int)ErrorType.Success;
            // For VMR this struct receives the header at the start of the returned DIB.
            BitmapInfoHeader info = new();
            info.Size = Marshal.SizeOf(typeof(BitmapInfoHeader));
            IntPtr pImage = IntPtr.Zero;

            switch (m_preview)
            {
                case Renderer.Vmr7:
                    hr = m_vV7Ctrl!.GetCurrentImage(out pImage);
                    if (hr < 0) return hr;
                    // The VMR image is a packed DIB: the header, then the pixels. size is width
                    // times height times bytes per pixel; a 720x576 image at 32 bits gives
                    // 720*576*4 = 1658880, and data must be at least that long.
                    Marshal.PtrToStructure(pImage, info);
                    size = info.Width * info.Height * (info.BitCount / 8);
                    // The pixels start info.Size bytes past the start of the header.
                    Marshal.Copy(new IntPtr(pImage.ToInt64() + info.Size), data, 0, size);
                    break;
                case Renderer.Vmr9:
                    hr = m_vV9Ctrl!.GetCurrentImage(out pImage);
                    if (hr < 0) return hr;
                    Marshal.PtrToStructure(pImage, info);
                    size = info.Width * info.Height * (info.BitCount / 8);
                    Marshal.Copy(new IntPtr(pImage.ToInt64() + info.Size), data, 0, size);
                    break;
                case Renderer.Evr:
                    // On the EVR path the destination rectangle is set to the native frame size
                    // for the capture, so the image comes at full resolution. The window's
                    // rectangle is restored right after, even when the capture fails.
                    MFVideoNormalizedRect zoomRect = new();
                    DsRect windowRect = new();
                    // Get current video position and display rectangle
                    m_vMfCtrl!.GetVideoPosition(zoomRect, windowRect);
                    // Set new display rectangle equal to the video dimensions
                    DsRect displayRect = windowRect;
                    displayRect.left = 0;
                    displayRect.top = 0;
                    // The native size is the preview size for raw preview and the record size for
                    // the decoded graphs.
                    displayRect.right = m_previewRunning ? m_vWidth : m_rWidth;
                    displayRect.bottom = m_previewRunning ? m_vHeight : m_rHeight;
                    m_vMfCtrl.SetVideoPosition(zoomRect, displayRect);
                    // GetCurrentImage fills info with the header and returns the pixel buffer and
                    // its size in bytes.
                    hr = m_vMfCtrl.GetCurrentImage(info, out pImage, out int pSize, out _);
                    m_vMfCtrl.SetVideoPosition(zoomRect, windowRect);
                    if (hr < 0)
                        return hr;
                    // pSize bytes are copied, so data must be at least that large.
                    Marshal.Copy(pImage, data, 0, pSize);
                    size = pSize;
                    break;
                default:
                    break;
            }
            // The image buffer from either renderer is COM memory and is freed here; pImage is
            // still zero when no image was taken.
            Marshal.FreeCoTaskMem(pImage);
            return hr;
        }

        /// <summary>
        /// The S2263 board info block has the serial number at offset 0 and the firmware time stamp
        /// in four bytes at offset 4.
        /// </summary>
        public int GetFirmwareTimestamp(ref int value)
        {
            if (m_type == BoardType.S2263)
                return GetExtensionUnitControl(S2263XUControls.XU_SERIAL_NUMBER, 4, out value);
            return (int)ErrorType.Unspecified;
        }

        public int GetFirmwareVersion(ref int value)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    return GetS2253Param(S2253Parameters.S2253_FIRMWARE_VERSION, out value);
                case BoardType.S2263:
                    // S2263 keeps the version in the low 16 bits of its control block.
                    int hr = GetExtensionUnitControl(S2263XUControls.XU_FIRMWARE_VERSION, 0, out value, 0xFFFF);
                    value &= 0xFFFF;
                    return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetSerialNumber(ref int value)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    // On S2253 the driver fills the buffer with UTF-16 text. The first 12 bytes
                    // are six characters parsed as a decimal number, so "123456" becomes 123456.
                    byte[] data = new byte[256];
                    int hr = GetS2253SerialNumber(ref data);
                    Array.Resize(ref data, 12);
                    value = Convert.ToInt32(Encoding.Unicode.GetString(data));
                    return hr;
                case BoardType.S2263:
                    // S2263 reads four bytes at offset 0 of the board info block.
                    return GetExtensionUnitControl(S2263XUControls.XU_SERIAL_NUMBER, 0, out value);
                default:
                    return (int)ErrorType.Unspecified;
            }

        }

        /// <summary>
        /// Get current preview state
        /// </summary>
        /// <param name="value">Reference to boolean preview status</param>
        /// <returns>Status 0 is OK</returns>
        public int GetPreviewStatus(ref bool value)
        {
            // Raw and decoded preview both count; StartDecodedRecord also sets m_decodedRunning,
            // so a decoded recording reports true as well.
            value = (m_previewRunning || m_decodedRunning);
            return (int)ErrorType.Success;
        }

        /// <summary>
        /// Get current recording state
        /// </summary>
        /// <param name="value">Reference to boolean record status</param>
        /// <returns>Status 0 is OK</returns>
        public int GetRecordStatus(ref bool value)
        {
            // Reflects the flag set by StartRecord or StartDecodedRecord, not the graph's actual
            // state.
            value = m_recordRunning;
            return (int)ErrorType.Success;
        }

        public int GetAudioStatus(ref bool value)
        {
            // value is true exactly when the audio graph volume reads 0, the level
            // SetAudioVolume(0) sets; without an audio graph it is false.
            if (m_aBasic != null)
            {
                m_aBasic.get_Volume(out int val);
                if (val == 0) value = true; else value = false;
                return (int)ErrorType.Success;
            }
            else
            {
                value = false;
                return (int)ErrorType.Success;
            }
        }

        public int GetAhdStandard(ref AhdStandard value)
        {
            int val;
            if (m_type == BoardType.S2263)
            {
                // Bit 0 of the lock byte is the lock flag and bits 1-2 hold the AHD standard.
                // Example: 0x05 gives (5 >> 1) & 3 = 2, which is Tvi.
                int hr = GetExtensionUnitControl(S2263XUControls.XU_VIDEO_LOCK, 0, out val, 0xFF);
                value = (AhdStandard)((val >> 1) & 3);
                return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        /// <summary>
        /// Read video capture width in pixels
        /// </summary>
        /// <param name="value">Reference to video width</param>
        /// <returns>Status 0 is OK</returns>
        public int GetVideoWidth(ref int value)
        {
            // S2253 reads the driver's preview width; S2263 reads bytes 4-5 of the video decoder
            // info block.
            switch (m_type)
            {
                case BoardType.S2253: return GetS2253Param(S2253Parameters.S2253_PREVIEW_WIDTH, out value);
                case BoardType.S2263: return GetExtensionUnitControl(S2263XUControls.XU_VIDDEC_FRAMERATE, 4, out value, 0xFFFF);
            }
            return (int)ErrorType.Unspecified;
        }

        /// <summary>
        /// Read video capture height in pixels
        /// </summary>
        /// <param name="value">Reference to video height</param>
        /// <returns>Status 0 is OK</returns>
        public int GetVideoHeight(ref int value)
        {
            // S2253 reads the driver's preview height; S2263 reads bytes 6-7 of the same block
            // that GetVideoWidth reads.
            switch (m_type)
            {
                case BoardType.S2253: return GetS2253Param(S2253Parameters.S2253_PREVIEW_HEIGHT, out value);
                case BoardType.S2263: return GetExtensionUnitControl(S2263XUControls.XU_VIDDEC_FRAMERATE, 6, out value, 0xFFFF);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetVideoFramerate(ref int value)
        {
            // The S2263 frame rate is the full four bytes at offset 0; S2253 has no equivalent
            // here.
            if (m_type == BoardType.S2263)
                return GetExtensionUnitControl(S2263XUControls.XU_VIDDEC_FRAMERATE, 0, out value);
            return (int)ErrorType.Unspecified;
        }

        public int GetVideoInterlace(ref int value)
        {
            if (m_type == BoardType.S2263)
            {
                // The interlace flag is bit 7 of byte 8, so 0x80 gives 1.
                int hr = GetExtensionUnitControl(S2263XUControls.XU_VIDDEC_FRAMERATE, 8, out value, 0xFF);
                value >>= 7;
                value &= 1;
                return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetVideoInfo(ref int width, ref int height, ref int framerate, ref int interlace)
        {
            // Stops at the first negative status. On S2253 width and height are filled, then the
            // frame rate read returns Unspecified.
            int status = GetVideoWidth(ref width);
            if (status < 0) return status;
            status = GetVideoHeight(ref height);
            if (status < 0) return status;
            status = GetVideoFramerate(ref framerate);
            if (status < 0) return status;
            status = GetVideoInterlace(ref interlace);
            return status;
        }

        public int GetVideoLock(ref bool value)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    int hr = GetS2253Param(S2253Parameters.S2253_INPUT_HVLOCK, out int val);
                    // S2253 counts any lock level above zero as locked; S2263 uses bit 0 of the
                    // lock byte.
                    value = val > 0;
                    return hr;
                case BoardType.S2263:
                    hr = GetExtensionUnitControl(S2263XUControls.XU_VIDEO_LOCK, 0, out val, 0xFF);
                    value = (val & 1) == 1;
                    return hr;
                default:
                    return (int)ErrorType.Unspecified;
            }
        }


        public int GetVideoStandard(ref int value)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    int hr = GetS2253Param(S2253Parameters.S2253_INPUT_VIDEO_STANDARD, out int val);
                    // The S2253 driver reports 2 for PAL, and anything else is treated as NTSC;
                    // the result is returned as the VideoStandard value 16 or 1.
                    if (val == 2) { value = (int)VideoStandard.Pal; return hr; } else { value = (int)VideoStandard.Ntsc; return hr; }
                case BoardType.S2263:
                    hr = GetExtensionUnitControl(S2263XUControls.XU_VIDEO_LOCK, 0, out value, 0xFF);
                    // S2263 returns the lock byte without its lock bit, so the AHD standard bits
                    // end up at bit 0. Example: 0x05 gives 2.
                    value >>= 1;
                    return hr;
                default:
                    return (int)ErrorType.Unspecified;
            }
        }


        /// <summary>
        /// Set video standard NTSC or PAL
        /// </summary>
        /// <param name="value">Requested standard</param>
        /// <returns>Status 0 is OK</returns>
        public int SetVideoStandard(int value)
        {
            // Refused while video runs; S2263 has no standard setting here.
            if (m_videoRunning)
                return (int)ErrorType.Running;
            // Maps Pal to the driver's 2 and every other value to 1.
            if (m_type == BoardType.S2253)
                return SetS2253Param(S2253Parameters.S2253_INPUT_VIDEO_STANDARD, value == (int)VideoStandard.Pal ? 2 : 1);
            return (int)ErrorType.Unspecified;
        }

        /// <summary>
        /// Start video preview in the display window
        /// </summary>
        /// <returns>Status 0 is OK</returns>
        public int StartDecodedPreview()
        {
            // Only one video graph can exist at a time, so any running preview or decoded graph
            // blocks a new one.
            if (m_videoRunning)
                return (int)ErrorType.Running;

            int hr = BuildDecodedPreviewGraph();
            if (hr != 0)
                return hr;

            // With no reference clock the graph renders samples as they arrive instead of
            // scheduling them.
            m_vFilt!.SetSyncSource(null!);
            // Run can return a positive status while the graph is still moving to Running, which
            // is why GetState follows.
            hr = m_vMedia!.Run();
            if (hr >= 0)
            {
                // Waits up to 3 seconds for the graph to reach Running. A GetState result other
                // than S_OK skips the state check, and the flags are still set and that result
                // returned.
                if ((hr = m_vMedia.GetState(3000, out FilterState state)) == WinSDK.S_OK && state != FilterState.Running)
                    return (int)ErrorType.Unspecified;
                m_videoRunning = true;
                m_decodedRunning = true;
            }
            return hr;

        }
        public int StartDecodedRecord()
        {
            if (m_videoRunning)
                return (int)ErrorType.Running;

            int hr = BuildDecodedRecordGraph();
            if (hr != 0)
                return hr;

            // Pushes the stored path into the dump filter that BuildDecodedRecordGraph just
            // created; m_recordRunning is still false here, so SetFileName accepts it.
            SetFileName(m_file);

            m_vFilt!.SetSyncSource(null!);
            hr = m_vMedia!.Run();
            if (hr >= 0)
            {
                if ((hr = m_vMedia.GetState(3000, out FilterState state)) == WinSDK.S_OK && state != FilterState.Running)
                    return (int)ErrorType.Unspecified;
                m_videoRunning = true;
                m_decodedRunning = true;
                m_recordRunning = true;
            }
            return hr;

        }
        public int StartPreview()
        {
            if (m_videoRunning)
                return (int)ErrorType.Running;

            int hr = BuildPreviewGraph();
            if (hr != 0)
                return hr;

            // Resets frame decimation before running, while m_videoRunning is still false, so
            // SetFrameSkip does not refuse it.
            SetFrameSkip(0);

            m_vFilt!.SetSyncSource(null!);
            hr = m_vMedia!.Run();
            if (hr >= 0)
            {
                if ((hr = m_vMedia.GetState(3000, out FilterState state)) == WinSDK.S_OK && state != FilterState.Running)
                    return (int)ErrorType.Unspecified;
                m_videoRunning = true;
                m_previewRunning = true;
            }
            return hr;
        }

        /// <summary>
        /// Start video capture to the specified file
        /// </summary>
        /// <returns>Status 0 is OK</returns>
        public int StartRecord()
        {
            // Guarded only by m_recordRunning, so a record graph can run beside the preview graph.
            if (m_recordRunning)
                return (int)ErrorType.Running;

            int hr = BuildRecordGraph();
            if (hr != 0) return hr;

            // An empty path means the null renderer was used and there is no dump filter to name.
            if (m_file != "") SetFileName(m_file!);

            m_rFilt!.SetSyncSource(null!);
            hr = m_rMedia!.Run();
            if (hr >= 0)
            {
                if ((hr = m_rMedia.GetState(3000, out FilterState state)) == WinSDK.S_OK && state != FilterState.Running)
                    return (int)ErrorType.Unspecified;
                m_recordRunning = true;
            }
            return hr;
        }

        /// <summary>
        /// Stop video capture and write file to disk
        /// </summary>
        /// <returns>Status 0 is OK</returns>
        public int StopRecord()
        {
            // Tears down the record graph: stop, then remove and release each filter, then the
            // graph. Every step tolerates a graph that was never built, and interfaces cast from
            // the released objects are dropped.
            m_recordRunning = false;
            m_rMedia?.Stop();
            m_rGraph?.RemoveFilter(m_rCrossbar);
            if (m_rCrossbar != null) Marshal.ReleaseComObject(m_rCrossbar);
            m_rCrossbar = null;
            m_rGraph?.RemoveFilter(m_rCapture);
            if (m_rCapture != null) Marshal.ReleaseComObject(m_rCapture);
            m_rCapture = null;
            m_rAnDec = null;

            m_rGraph?.RemoveFilter(m_rSample);
            if (m_rSample != null) Marshal.ReleaseComObject(m_rSample);
            m_rSample = null;
            m_rISample = null;
            m_rGraph?.RemoveFilter(m_dump);
            if (m_dump != null) Marshal.ReleaseComObject(m_dump);
            m_dump = null;
            m_rGraph?.RemoveFilter(m_null);
            if (m_null != null) Marshal.ReleaseComObject(m_null);
            m_null = null;

            // The graph itself is released only after its filters are removed and released.
            if (m_rGraph != null) Marshal.ReleaseComObject(m_rGraph);
            m_rGraph = null;

            m_rFilt = null;
            m_rMedia = null;

            return (int)ErrorType.Success;
        }

        /// <summary>
        /// Stop video preview
        /// </summary>
        /// <returns>Status 0 is OK</returns>
        public int StopStream()
        {
            // Tears down everything m_vGraph may hold for raw preview, decoded preview or decoded
            // record; filters that a mode did not create are null and skipped.
            m_videoRunning = false;
            m_previewRunning = false;
            m_decodedRunning = false;
            m_vMedia?.Stop();
            m_vGraph?.RemoveFilter(m_vCrossbar);
            if (m_vCrossbar != null) Marshal.ReleaseComObject(m_vCrossbar);
            m_vCrossbar = null;
            m_vGraph?.RemoveFilter(m_vCapture);
            if (m_vCapture != null) Marshal.ReleaseComObject(m_vCapture);
            m_vCapture = null;
            m_vAnDec = null;
            m_vGraph?.RemoveFilter(m_vSample);
            if (m_vSample != null) Marshal.ReleaseComObject(m_vSample);
            m_vSample = null;
            m_vISample = null;
            m_vGraph?.RemoveFilter(m_tee);
            if (m_tee != null) Marshal.ReleaseComObject(m_tee);
            m_tee = null;
            m_vGraph?.RemoveFilter(m_dump);
            if (m_dump != null) Marshal.ReleaseComObject(m_dump);
            m_dump = null;
            m_vGraph?.RemoveFilter(m_tsoutput);
            if (m_tsoutput != null) Marshal.ReleaseComObject(m_tsoutput);
            m_tsoutput = null;
            m_vGraph?.RemoveFilter(m_demux);
            if (m_demux != null) Marshal.ReleaseComObject(m_demux);
            m_demux = null;
            m_vGraph?.RemoveFilter(m_vDecoder);
            if (m_vDecoder != null) Marshal.ReleaseComObject(m_vDecoder);
            m_vDecoder = null;
            m_vGraph?.RemoveFilter(m_colorconv);
            if (m_colorconv != null) Marshal.ReleaseComObject(m_colorconv);
            m_colorconv = null;
            // The EVR display control was returned by GetService as a separate object, so it is
            // released on its own; the other renderer interfaces are casts of m_vRenderer and are
            // only cleared.
            if (m_vMfCtrl != null) Marshal.ReleaseComObject(m_vMfCtrl);
            m_vMfCtrl = null;
            m_vGraph?.RemoveFilter(m_vRenderer);
            if (m_vRenderer != null) Marshal.ReleaseComObject(m_vRenderer);
            m_vRenderer = null;
            m_vV7Ctrl = null;
            m_vV7Filt = null;
            m_vV9Ctrl = null;
            m_vV9Filt = null;
            m_vMfSvc = null;
            m_vQualProp = null;
            if (m_vGraph != null) Marshal.ReleaseComObject(m_vGraph);
            m_vGraph = null;

            m_vFilt = null;
            m_vMedia = null;

            return (int)ErrorType.Success;
        }

        /// <summary>
        /// Register callback to receive samples from the preview or record process
        /// </summary>
        /// <param name="cb">Delegate to be called, null to unregister</param>
        /// <returns>Status 0 is OK</returns>
        public int RegisterCallback(SampleGrabberCB.callback cb)
        {
            // At least one built grabber is needed.
            if (m_rISample == null && m_vISample == null)
                return (int)ErrorType.NotRunning;

            int hr = (int)ErrorType.Unspecified;
            if (cb != null)
            {
                // The record grabber is chosen only for a plain record graph; a decoded recording
                // runs in m_vGraph, so its grabber is m_vISample.
                if (m_recordRunning && !m_decodedRunning)
                {
                    m_rCallback = new SampleGrabberCB();
                    m_rCallback.sampleEvent += cb;
                    // Mode 0 makes the grabber call SampleCB with each media sample.
                    hr = m_rISample!.SetCallback(m_rCallback, 0);
                }
                else
                {
                    m_vCallback = new SampleGrabberCB();
                    m_vCallback.sampleEvent += cb;
                    hr = m_vISample!.SetCallback(m_vCallback, 0);
                }
            }
            else
            {
                if (m_recordRunning && !m_decodedRunning)
                {
                    m_rCallback = null;
                    hr = m_rISample!.SetCallback(null!, 0);
                }
                else
                {
                    m_vCallback = null;
                    // Clearing the video callback returns 0 when no video grabber exists.
                    hr = m_vISample != null ? m_vISample.SetCallback(null!, 0) : 0;
                }
            }
            return hr;
        }
        #endregion

        /// <summary>
        /// Get decoder acceleration type
        /// </summary>
        /// <param name="value">Reference to Decoder accelerator enumeration</param>
        public void GetDecoderType(out Decoder value)
        {
            value = m_accel;
        }

        /// <summary>
        /// Set decoder acceleration type
        /// </summary>
        /// <param name="value">Desired Accelerator setting</param>
        public void SetDecoderType(Decoder value)
        {
            // Ignored while video runs, since the decoder is chosen when a graph is built; the new
            // value applies to the next start.
            if (m_videoRunning) return;
            m_accel = value;
        }

        /// <summary>
        /// Get current preview frame rate in hertz
        /// </summary>
        /// <param name="value">Reference to fractional frame rate</param>
        /// <returns>Status 0 is OK</returns>
        public float GetPreviewFramerate(ref float value)
        {
            // Only the raw preview graph qualifies; decoded graphs report NotRunning here.
            if (!m_previewRunning)
                return (int)ErrorType.NotRunning;

            if (m_vQualProp != null)
            {
                int ret = m_vQualProp.get_AvgFrameRate(out int val);
                // IQualProp reports frames per second times 100, so 2500 gives 25.0.
                value = val / 100.0f;
                return ret;
            }
            return (int)ErrorType.Unspecified;
        }

        /// <summary>
        /// Get preview image size in pixels
        /// </summary>
        /// <param name="width">Reference to preview width</param>
        /// <param name="height">Reference to preview height</param>
        public void GetPreviewSize(out int width, out int height)
        {
            width = m_vWidth;
            height = m_vHeight;
        }

        /// <summary>
        /// Set preview image size in pixels
        /// </summary>
        /// <param name="width">Desired preview width</param>
        /// <param name="height">Desired preview height</param>
        public void SetPreviewSize(int width, int height)
        {
            // No running check; the new size applies to the next BuildPreviewGraph.
            m_vWidth = width;
            m_vHeight = height;
        }

        /// <summary>
        /// Get recording image size in pixels
        /// </summary>
        /// <param name="width">Reference to record width</param>
        /// <param name="height">Reference to record height</param>
        public void GetRecordSize(out int width, out int height)
        {
            width = m_rWidth;
            height = m_rHeight;
        }

        /// <summary>
        /// Set recording image size in pixels
        /// </summary>
        /// <param name="width">Desired record width</param>
        /// <param name="height">Desired record height</param>
        public void SetRecordSize(int width, int height)
        {
            // Takes effect in the next record or decoded graph.
            m_rWidth = width;
            m_rHeight = height;
        }

        /// <summary>
        /// Get video preview renderer
        /// </summary>
        /// <param name="value">Reference to preview renderer enumeration</param>
        public void GetRendererType(out Renderer value)
        {
            value = m_preview;
        }

        /// <summary>
        /// Set video preview renderer
        /// </summary>
        /// <param name="value">Desired renderer setting</param>
        public void SetRendererType(Renderer value)
        {
            // Applies to the next graph build; a running graph keeps its renderer.
            if (m_videoRunning) return;
            m_preview = value;
        }

        public void GetVideoStandard(out VideoStandard value)
        {
            // Returns the cached standard, not the device's; GetVideoStandard(ref int) reads the
            // board.
            value = m_standard;
        }

        /// <summary>
        /// Set the NTSC or PAL video standard for preview and recording
        /// </summary>
        /// <param name="value">Desired standard</param>
        public void SetVideoStandard(VideoStandard value)
        {
            // On S2253 the output standard is written even while video runs; the cached standard,
            // sizes and frame rate change only when stopped.
            if (m_type == BoardType.S2253)
                SetS2253Param(S2253Parameters.S2253_OUTPUT_VIDEO_STANDARD, value == VideoStandard.Pal ? 2 : 1);
            if (m_videoRunning)
                return;
            m_standard = value;
            switch (m_standard)
            {
                case VideoStandard.Ntsc:
                    // NTSC sets the S2253 sizes to 640x480 at 30 fps and PAL to 720x576 at 25;
                    // S2263 keeps its sizes and only the frame rate changes.
                    if (m_type == BoardType.S2253) { m_rWidth = m_vWidth = 640; m_rHeight = m_vHeight = 480; }
                    m_framerate = 30;
                    break;
                case VideoStandard.Pal:
                    if (m_type == BoardType.S2253) { m_rWidth = m_vWidth = 720; m_rHeight = m_vHeight = 576; }
                    m_framerate = 25;
                    break;
            }
        }

        public int SetFileName(string? file)
        {
            // A running recording keeps its path.
            if (m_recordRunning)
                return (int)ErrorType.Running;
            m_file = file;
            // When a dump filter already exists the path is applied now; otherwise it is stored
            // for the next record build.
            if (m_dump != null) ((IFileSinkFilter)m_dump!).SetFileName(file, null);
            return (int)ErrorType.Success;
        }

        public int GetAspectRatio(ref AspectRatio value)
        {

            if (m_type == BoardType.S2263)
            {
                // In the S2263 capture parameter block the aspect ratio is bits 6-7 of byte 8, so
                // 0x40 is R4_3.
                int hr = GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 8, out int val, 0xC0);
                value = (AspectRatio)val;
                return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetAspectRatio(AspectRatio value)
        {
            // The ratio is shifted into bits 6-7 of byte 8, so R16_9 (2) becomes 0x80.
            if (m_type == BoardType.S2263)
                return SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 8, (int)value, 0xC0);
            return (int)ErrorType.Unspecified;
        }

        public int GetBitrate(ref int value)
        {
            // The S2263 bitrate is the low 15 bits of capture parameter bytes 0-1.
            switch (m_type)
            {
                case BoardType.S2253: return GetS2253Bitrate(out value);
                case BoardType.S2263: return GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 0, out value, 0x7FFF);
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetBitrate(ref int value)
        {
            if (m_videoRunning) return (int)ErrorType.Running;
            // S2263 values are clamped to 100-20000 before writing, so 50 is sent as 100 and 25000
            // as 20000; value itself is not changed.
            switch (m_type)
            {
                case BoardType.S2253: return SetS2253Bitrate(value);
                // 100kb-20Mb
                case BoardType.S2263: return SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 0, value < 100 ? 100 : value > 20000 ? 20000 : value, 0x7FFF);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetFixedQp(ref int iframeQp, ref int pframeQp)
        {
            switch (m_type)
            {
                // Reads the I-frame QP and then the P-frame QP, stopping after the first failure.
                case BoardType.S2253:
                    int hr = GetS2253Param(S2253Parameters.S2253_CAPTURE_INTRAFRAMEQP, out iframeQp);
                    if (hr < 0) return hr;
                    hr = GetS2253Param(S2253Parameters.S2253_CAPTURE_INTERPFRAMEQP, out pframeQp);
                    return hr;
                case BoardType.S2263:
                    // S2263 keeps both QPs as six-bit fields in bytes 7 and 8; byte 8 also holds
                    // the aspect ratio in bits 6-7, which these masks leave alone.
                    hr = GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 7, out iframeQp, 0x3F);
                    if (hr < 0) return hr;
                    hr = GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 8, out pframeQp, 0x3F);
                    return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetFixedQp(int iframeQp, int pframeQp)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    if (iframeQp < -1 || iframeQp > 42 ||
                        pframeQp < -1 || pframeQp > 45)
                        return (int)ErrorType.Unspecified;
                    SetS2253Param(S2253Parameters.S2253_CAPTURE_INTRAFRAMEQP, iframeQp);
                    SetS2253Param(S2253Parameters.S2253_CAPTURE_INTERPFRAMEQP, pframeQp);
                    return (int)ErrorType.Success;
                case BoardType.S2263:
                    // S2263 has no range check here; the mask keeps six bits, so 70 would be
                    // written as 6.
                    int hr = SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 7, iframeQp, 0x3F);
                    if (hr < 0) return hr;
                    hr = SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 8, pframeQp, 0x3F);
                    return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetFrameSkip(ref int value)
        {
            // The S2263 frame skip is the low five bits of capture parameter byte 6.
            switch (m_type)
            {
                case BoardType.S2253: return GetS2253Param(S2253Parameters.S2253_CAPTURE_DECIMATION, out value);
                // Extension variable
                case BoardType.S2263: return GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 6, out value, 0x1F);
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetFrameSkip(int value)
        {
            if (m_videoRunning) return (int)ErrorType.Running;
            switch (m_type)
            {
                case BoardType.S2253: return SetS2253Param(S2253Parameters.S2253_CAPTURE_DECIMATION, value);
                case BoardType.S2263: return SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 6, value & 0x1F, 0x1F);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetGopSize(ref int value)
        {
            switch (m_type)
            {
                case BoardType.S2253: return GetS2253Param(S2253Parameters.S2253_CAPTURE_GOPSIZE, out value);
                // The S2263 GOP size is byte 2 of the capture parameters, 0-255.
                case BoardType.S2263: return GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 2, out value, 0xFF);
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetGopSize(int value)
        {
            if (m_videoRunning) return (int)ErrorType.Running;
            switch (m_type)
            {
                case BoardType.S2253: return SetS2253Param(S2253Parameters.S2253_CAPTURE_GOPSIZE, value);
                // Only the low byte is kept, so 300 is written as 44.
                case BoardType.S2263: return SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 2, value & 0xFF, 0xFF);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetH264Level(ref H264Level value)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    int hr = GetS2253Param(S2253Parameters.S2253_CAPTURE_H264_LEVEL, out int val);
                    value = (H264Level)val;
                    return hr;
                case BoardType.S2263:
                    // S2263 keeps a 0-14 index in the low nibble of byte 4, so index 9 becomes
                    // L3_1; an index of 15 leaves value unchanged.
                    hr = GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 4, out int res, 0xF);
                    switch (res)
                    {
                        case 0: value = H264Level.L1_0; break;
                        case 1: value = H264Level.L1B; break;
                        case 2: value = H264Level.L1_1; break;
                        case 3: value = H264Level.L1_2; break;
                        case 4: value = H264Level.L1_3; break;
                        case 5: value = H264Level.L2_0; break;
                        case 6: value = H264Level.L2_1; break;
                        case 7: value = H264Level.L2_2; break;
                        case 8: value = H264Level.L3_0; break;
                        case 9: value = H264Level.L3_1; break;
                        case 10: value = H264Level.L3_2; break;
                        case 11: value = H264Level.L4_0; break;
                        case 12: value = H264Level.L4_1; break;
                        case 13: value = H264Level.L4_2; break;
                        case 14: value = H264Level.L5_0; break;
                    }
                    return hr;
                default:
                    return (int)ErrorType.Unspecified;
            }
        }

        public int SetH264Level(H264Level value)
        {
            if (m_videoRunning) return (int)ErrorType.Running;
            switch (m_type)
            {
                case BoardType.S2253: return SetS2253Param(S2253Parameters.S2253_CAPTURE_H264_LEVEL, (int)value);
                case BoardType.S2263:
                    // Translates the level to the S2263 index; a value outside the enum members
                    // writes 0, the index for L1_0.
                    int res = 0;
                    switch (value)
                    {
                        case H264Level.L1_0: res = 0; break;
                        case H264Level.L1B: res = 1; break;
                        case H264Level.L1_1: res = 2; break;
                        case H264Level.L1_2: res = 3; break;
                        case H264Level.L1_3: res = 4; break;
                        case H264Level.L2_0: res = 5; break;
                        case H264Level.L2_1: res = 6; break;
                        case H264Level.L2_2: res = 7; break;
                        case H264Level.L3_0: res = 8; break;
                        case H264Level.L3_1: res = 9; break;
                        case H264Level.L3_2: res = 10; break;
                        case H264Level.L4_0: res = 11; break;
                        case H264Level.L4_1: res = 12; break;
                        case H264Level.L4_2: res = 13; break;
                        case H264Level.L5_0: res = 14; break;
                    }
                    return SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 4, res, 0xF);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetH264Profile(ref H264Profile value)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    int hr = GetS2253Param(S2253Parameters.S2253_CAPTURE_H264_PROFILE, out int val);
                    value = (H264Profile)val;
                    return hr;
                case BoardType.S2263:
                    // Bits 4-5 of byte 4: 1 is Main, 3 is High, anything else is Baseline.
                    hr = GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 4, out int res, 0x30);
                    switch (res)
                    {
                        case 1: value = H264Profile.Main; break;
                        case 3: value = H264Profile.High; break;
                        default: value = H264Profile.Baseline; break;
                    }
                    return hr;
                default:
                    return (int)ErrorType.Unspecified;
            }
        }

        public int SetH264Profile(H264Profile value)
        {
            if (m_videoRunning) return (int)ErrorType.Running;
            switch (m_type)
            {
                case BoardType.S2253: return SetS2253Param(S2253Parameters.S2253_CAPTURE_H264_PROFILE, (int)value);
                case BoardType.S2263:
                    // Baseline and unknown values write 0.
                    int res = 0;
                    switch (value)
                    {
                        case H264Profile.Main: res = 1; break;
                        case H264Profile.High: res = 3; break;
                    }
                    return SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 4, res, 0x30);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetInput(ref int value)
        {
            // Works for either board through the capture filter's selector node.
            return ExtensionUnitSelector(false, ref value);
        }

        public int SetInput(int value)
        {
            return ExtensionUnitSelector(true, ref value);
        }

        public int GetInputCrop(ref int left, ref int top, ref int width, ref int height)
        {
            // S2253 only; reads left, top, width and height in turn and stops at the first
            // failure.
            if (m_type == BoardType.S2253)
            {
                int hr = GetS2253Param(S2253Parameters.S2253_INPUT_CROP_LEFT, out left);
                if (hr < 0)
                    return hr;
                hr = GetS2253Param(S2253Parameters.S2253_INPUT_CROP_TOP, out top);
                if (hr < 0)
                    return hr;
                hr = GetS2253Param(S2253Parameters.S2253_INPUT_CROP_WIDTH, out width);
                if (hr < 0)
                    return hr;
                hr = GetS2253Param(S2253Parameters.S2253_INPUT_CROP_HEIGHT, out height);
                return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetInputCrop(int left, int top, int width, int height)
        {
            // Writes the four crop values in order; an earlier failure leaves the later ones
            // unwritten.
            if (m_type == BoardType.S2253)
            {
                int hr = SetS2253Param(S2253Parameters.S2253_INPUT_CROP_LEFT, left);
                if (hr < 0)
                    return hr;
                hr = SetS2253Param(S2253Parameters.S2253_INPUT_CROP_TOP, top);
                if (hr < 0)
                    return hr;
                hr = SetS2253Param(S2253Parameters.S2253_INPUT_CROP_WIDTH, width);
                if (hr < 0)
                    return hr;
                hr = SetS2253Param(S2253Parameters.S2253_INPUT_CROP_HEIGHT, height);
                return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetInterlaceMode(ref InterlaceMode value)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    int hr = GetS2253Param(S2253Parameters.S2253_INTERPOLATE, out int val);
                    // S2253 reports 1 as Interpolate and everything else as Interlace.
                    value = val == 1 ? InterlaceMode.Interpolate : InterlaceMode.Interlace;
                    return hr;
                case BoardType.S2263:
                    // S2263 stores the mode in the upper nibble of byte 5.
                    hr = GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 5, out int res, 0xF0);
                    value = (InterlaceMode)res;
                    return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetInterlaceMode(InterlaceMode value)
        {
            if (m_videoRunning)
                return (int)ErrorType.Running;
            switch (m_type)
            {
                // S2253 writes 1 for Interpolate and 0 for any other mode.
                case BoardType.S2253: return SetS2253Param(S2253Parameters.S2253_INTERPOLATE, (int)value < 1 ? 1 : 0);
                // The ordinal goes into the upper nibble, so FieldSeqTB (5) becomes 0x50.
                case BoardType.S2263: return SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 5, (int)value, 0xF0);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetJpegQuality(ref int value)
        {
            // The S2263 quality is the low seven bits of capture parameter byte 9.
            switch (m_type)
            {
                case BoardType.S2253: return GetS2253Param(S2253Parameters.S2253_CAPTURE_JPEG_QUALITY, out value);
                case BoardType.S2263: return GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 9, out value, 0x7F);
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetJpegQuality(int value)
        {
            switch (m_type)
            {
                case BoardType.S2253: return SetS2253Param(S2253Parameters.S2253_CAPTURE_JPEG_QUALITY, value);
                case BoardType.S2263: return SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 9, value & 100, 0x7F);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetRateMode(ref bool vbr)
        {
            if (m_type == BoardType.S2263)
            {
                // Bits 6-7 of byte 4, which the level and profile fields share; any nonzero value
                // means variable bit rate.
                int hr = GetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 4, out int val, 0xC0);
                vbr = val > 0;
                return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetRateMode(bool vbr)
        {
            if (m_videoRunning) return (int)ErrorType.Running;
            // VBR writes 1 into bits 6-7, giving 0x40 in byte 4.
            if (m_type == BoardType.S2263)
                return SetExtensionUnitControl(S2263XUControls.XU_CAPTURE_PARAMS, 4, vbr ? 1 : 0, 0xC0);
            return (int)ErrorType.Unspecified;
        }

        public int GetBrightness(ref int level)
        {
            // The four ProcAmp getters and setters go through the settings filter for either
            // board.
            return AMProcAmpProperty(false, VideoProcAmpProperty.Brightness, ref level);
        }

        public int GetContrast(ref int level)
        {
            return AMProcAmpProperty(false, VideoProcAmpProperty.Contrast, ref level);
        }

        public int GetHue(ref int level)
        {
            return AMProcAmpProperty(false, VideoProcAmpProperty.Hue, ref level);
        }

        public int GetSaturation(ref int level)
        {
            return AMProcAmpProperty(false, VideoProcAmpProperty.Saturation, ref level);
        }

        public int SetBrightness(ref int level)
        {
            return AMProcAmpProperty(true, VideoProcAmpProperty.Brightness, ref level);
        }

        public int SetCombFilter(ref CombFilter value)
        {
            // S2253 only: the two low bits of the filter go into bits 2-3 of the register write
            // value, so Adaptive (2) gives 0x1A08.
            if (m_type == BoardType.S2253)
                return SetS2253Param(S2253Parameters.S2253_VIDREG_WRITE, 0x1A00 | (int)(value & (CombFilter)3) << 2);
            return (int)ErrorType.Unspecified;
        }


        public int SetChromaFilter(ref ChromaFilter value)
        {
            if (m_type == BoardType.S2253)
            {
                // Two register writes: wf1_4170MHz (4) gives 0x1B14 and then 0xE00, since only its
                // low two bits (0) go into the second. The second write is skipped if the first
                // fails.
                int hr = SetS2253Param(S2253Parameters.S2253_VIDREG_WRITE, 0x1B10 | (int)value & 7);
                if (hr < 0) return hr;
                hr = SetS2253Param(S2253Parameters.S2253_VIDREG_WRITE, 0xE00 | (int)value & 3);
                return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetContrast(ref int level)
        {
            return AMProcAmpProperty(true, VideoProcAmpProperty.Contrast, ref level);
        }

        public int SetHue(ref int level)
        {
            return AMProcAmpProperty(true, VideoProcAmpProperty.Hue, ref level);
        }

        public int SetSaturation(ref int level)
        {
            return AMProcAmpProperty(true, VideoProcAmpProperty.Saturation, ref level);
        }

        public int StartAudio()
        {
            if (m_audioRunning)
                return (int)ErrorType.Running;

            // Builds a fresh audio graph; unlike the video graphs, its reference clock is left as
            // is.
            int hr = BuildAudioGraph();
            if (hr != 0)
                return hr;

            hr = m_aMedia!.Run();
            if (hr >= 0)
            {
                // Same 3-second wait as in the video graphs.
                if ((hr = m_aMedia.GetState(3000, out FilterState state)) == WinSDK.S_OK && state != FilterState.Running)
                    return (int)ErrorType.Unspecified;
                m_audioRunning = true;
            }
            return hr;
        }

        public int StopAudio()
        {
            // Stops and releases the audio graph; the filters in it are not removed one by one.
            m_audioRunning = false;
            m_aMedia?.Stop();
            if (m_aCapture != null && m_aSample != null)
            {
                m_aISample = null;
            }
            if (m_aGraph != null) Marshal.ReleaseComObject(m_aGraph);
            m_aGraph = null;
            m_aBasic = null;
            m_aMedia = null;

            return (int)ErrorType.Success;
        }

        public int RegisterAudioCallback(SampleGrabberCB.callback cb)
        {
            // A built audio graph is needed.
            if (m_aISample == null)
                return (int)ErrorType.NotRunning;
            if (cb != null)
            {
                m_aCallback = new SampleGrabberCB();
                m_aCallback.sampleEvent += cb;
                return m_aISample.SetCallback(m_aCallback, 0);
            }
            else
            {
                m_aCallback = null;
                return m_aISample.SetCallback(null!, 0);
            }
        }

        public int SetAudioVolume(int dBVal)
        {
            if (m_aBasic != null)
            {
                // Clamps to -100..0 dB and converts to the hundredths of a decibel that
                // IBasicAudio uses, so -20 becomes -2000. Without an audio graph nothing happens
                // and Success is returned.
                if (dBVal < -100) dBVal = -100;
                if (dBVal > 0) dBVal = 0;
                return m_aBasic.put_Volume(dBVal * 100);
            }
            return (int)ErrorType.Success;
        }

        public int GetAudioBitrate(ref AudioBitrate value)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    int hr = GetS2253Param(S2253Parameters.S2253_CAPTURE_ABITRATE, out int val);
                    value = (AudioBitrate)val;
                    return hr;
                case BoardType.S2263:
                    // S2263 keeps the bitrate in the low 16 bits of the audio bitrate control.
                    hr = GetExtensionUnitControl(S2263XUControls.XU_AUDIO_BITRATE, 0, out val);
                    value = (AudioBitrate)(val & 0xFFFF);
                    return hr;
                default:
                    return (int)ErrorType.Unspecified;
            }
        }

        public int SetAudioBitrate(AudioBitrate value)
        {
            if (m_videoRunning) return (int)ErrorType.Running;
            switch (m_type)
            {
                case BoardType.S2253: return SetS2253Param(S2253Parameters.S2253_CAPTURE_ABITRATE, (int)value);
                case BoardType.S2263: return SetExtensionUnitControl(S2263XUControls.XU_AUDIO_BITRATE, 0, (int)value);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetAudioGain(ref bool agc, ref int gain)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    int hr = GetS2253Param(S2253Parameters.S2253_RECORD_AGC, out int val);
                    // On S2253, AGC is bit 0 of its parameter and the gain is the low seven bits
                    // of the volume parameter.
                    agc = (val & 1) == 1;
                    if (hr < 0)
                        return hr;
                    hr = GetS2253Param(S2253Parameters.S2253_RECORD_VOLUME, out val);
                    gain = val & 0x7F;
                    return hr;
                case BoardType.S2263:
                    hr = GetExtensionUnitControl(S2263XUControls.XU_AUDIO_VOLUME, 0, out gain);
                    // S2263 packs AGC into bit 7 and the gain into bits 0-6 of the first byte.
                    agc = ((gain >> 7) & 1) == 1;
                    gain &= 0x7F;
                    return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetAudioGain(bool agc, int gain)
        {
            if (m_videoRunning) return (int)ErrorType.Running;
            // The gain keeps seven bits, so 130 becomes 2.
            gain &= 0x7F;
            switch (m_type)
            {
                case BoardType.S2253:
                    // S2253 writes 3 to turn AGC on and 0 to turn it off; the same gain goes into
                    // both bytes of the volume value.
                    int hr = SetS2253Param(S2253Parameters.S2253_RECORD_AGC, agc ? 3 : 0);
                    if (hr < 0)
                        return hr;
                    hr = SetS2253Param(S2253Parameters.S2253_RECORD_VOLUME, gain | (gain << 8));
                    return hr;
                case BoardType.S2263:
                    // The S2263 byte holds the gain in bits 0-6 and AGC in bit 7, repeated in the
                    // next byte, so gain 40 with AGC gives 0xA8 and then 0xA8A8.
                    int val = gain | ((agc ? 1 : 0) << 7);
                    val |= val << 8;
                    return SetExtensionUnitControl(S2263XUControls.XU_AUDIO_VOLUME, 0, val);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetAudioInput(ref int value)
        {
            // The S2263 input is the low byte of the audio input control.
            switch (m_type)
            {
                case BoardType.S2253: return GetS2253Param(S2253Parameters.S2253_RECORD_INPUT, out value);
                case BoardType.S2263: return GetExtensionUnitControl(S2263XUControls.XU_AUDIO_INPUT, 0, out value, 0xFF);
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetAudioInput(int value)
        {
            if (m_videoRunning) return (int)ErrorType.Running;
            switch (m_type)
            {
                case BoardType.S2253: return SetS2253Param(S2253Parameters.S2253_RECORD_INPUT, value);
                case BoardType.S2263: return SetExtensionUnitControl(S2263XUControls.XU_AUDIO_INPUT, 0, value, 0xFF);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetAudioMode(ref AudioMode value)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    // S2253 returns the cached value.
                    value = m_aMode;
                    return (int)ErrorType.Success;
                case BoardType.S2263:
                    int hr = GetExtensionUnitControl(S2263XUControls.XU_AUDIO_ENCODING, 0, out int val, 0xFF);
                    value = (AudioMode)(val & 0xFF);
                    return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetAudioMode(AudioMode value)
        {
            // The cached value is what GetAudioMode returns on S2253.
            m_aMode = value;
            switch (m_type)
            {
                case BoardType.S2253:
                    // S2253 writes even while video runs.
                    return SetS2253TsAudio(1, value);
                case BoardType.S2263:
                    // S2263 refuses the change while video runs.
                    if (m_videoRunning) return (int)ErrorType.Running;
                    return SetExtensionUnitControl(S2263XUControls.XU_AUDIO_ENCODING, 0, (int)value, 0xFF);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetOutput(ref Output value)
        {
            if (m_type == BoardType.S2263)
            {
                // In the S2263 display block byte 0 is output mode, byte 1 is output standard, and
                // byte 2 is output connector.
                int hr = GetExtensionUnitControl(S2263XUControls.XU_DISPLAY_PARAMS, 2, out int val, 0xFF);
                value = (Output)val;
                return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetOutput(Output value)
        {
            // Writes the connector into byte 2 of the display block; S2253 has no connector
            // setting here.
            if (m_type == BoardType.S2263)
                return SetExtensionUnitControl(S2263XUControls.XU_DISPLAY_PARAMS, 2, (int)value, 0xFF);
            return (int)ErrorType.Unspecified;
        }

        public int GetOutputMode(ref OutputMode value)
        {
            if (m_type == BoardType.S2263)
            {
                int hr = GetExtensionUnitControl(S2263XUControls.XU_DISPLAY_PARAMS, 0, out int val, 0xFF);
                value = (OutputMode)val;
                return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetOutputMode(OutputMode value)
        {
            // No running check here; S2263 writes byte 0 of the display block.
            switch (m_type)
            {
                case BoardType.S2253: return SetS2253Param(S2253Parameters.S2253_OUTPUT_MODE, (int)value);
                case BoardType.S2263: return SetExtensionUnitControl(S2263XUControls.XU_DISPLAY_PARAMS, 0, (int)value, 0xFF);
            }
            return (int)ErrorType.Unspecified;
        }

        public int GetOutputStandard(ref OutputStandard value)
        {
            if (m_type == BoardType.S2263)
            {
                int hr = GetExtensionUnitControl(S2263XUControls.XU_DISPLAY_PARAMS, 1, out int val, 0xFF);
                value = (OutputStandard)val;
                return hr;
            }
            return (int)ErrorType.Unspecified;
        }

        public int SetOutputStandard(OutputStandard value)
        {
            if (m_videoRunning)
                return (int)ErrorType.Running;
            switch (m_type)
            {
                // S2253 only switches VGA output on or off; every other standard writes 0.
                case BoardType.S2253: return SetS2253Param(S2253Parameters.S2253_OUTPUT_VGA, value == OutputStandard.Vga ? 1 : 0);
                case BoardType.S2263: return SetExtensionUnitControl(S2263XUControls.XU_DISPLAY_PARAMS, 1, (int)value, 0xFF);
            }
            return (int)ErrorType.Unspecified;
        }

        /// <summary>
        /// Apply a raw overlay buffer on S2253 or S2263 encoders
        /// </summary>
        /// <param name="data">Raw or compressed data buffer. Can be null for S2263 but not 2253</param>
        /// <param name="length">Size of the buffer in bytes. Can be zero for S2263 but can't be 2253</param>
        /// <param name="x">Pixel x offset from top left</param>
        /// <param name="y">Pixel y offset from top left</param>
        /// <param name="alpha">Set transparency level 0 is full transparent, 8 no transparent</param>
        /// <param name="stream">Stream 0 is record and 1 is preview</param>
        /// <param name="channel">Zero through 15 are overlay buffers, 2253 has special overlays</param>
        /// <returns>Status 0 is OK</returns>
        public int OverlayData(byte[]? data, int length, int x, int y, int alpha, int stream, int channel)
        {
            // Channels outside 0-15 are refused before any board-specific work.
            if (channel < 0 || channel > 15)
                return (int)ErrorType.Unspecified;
            switch (m_type)
            {
                case BoardType.S2253:
                    // update is fixed at 3 for every S2253 overlay.
                    S2253Ovl ovl = new()
                    {
                        id = (byte)(channel & 0xFF),
                        transparent = (byte)(alpha & 0xFF),
                        update = (byte)3
                    };
                    // Stream numbers 0-3 map to driver channels 1, 2, 0 and 3; any other stream
                    // keeps channel 0.
                    switch (stream)
                    {
                        case 0: ovl.channel = 1; break;
                        case 1: ovl.channel = 2; break;
                        case 2: ovl.channel = 0; break;
                        case 3: ovl.channel = 3; break;
                    }
                    ovl.xOffset = x;
                    ovl.yOffset = y;
                    ovl.length = length;
                    return SetS2253Ovl(ref ovl, data);

                case BoardType.S2263:
                    // The id packs the stream into bits 4-5 and the channel into bits 0-3, so
                    // stream 1, channel 3 gives 0x13. length is copied into the header before the
                    // check below.
                    S2263Ovl ext = new()
                    {
                        length = length,
                        id = (byte)(((stream & 3) << 4) | (channel & 0xF)),
                        alpha = (byte)(alpha & 0xFF),
                        x = (short)x,
                        y = (short)y
                    };
                    // Lengths below 4 are command-only messages: the header keeps the small length
                    // (OverlayShow sends 0 or 1, OverlayMove 3), but no payload bytes follow.
                    if (length < 4) length = 0;
                    // S2263Ovl marshals to 12 bytes (4 + 1 + 1 + 2 + 2, padded to 4-byte
                    // alignment), so a message is 2 + 12 + length bytes.
                    int size = Marshal.SizeOf(typeof(S2263Ovl));
                    IntPtr pos = Marshal.AllocHGlobal(size);
                    try
                    {
                        Marshal.StructureToPtr(ext, pos, false);
                        // Without a WinUSB connection from Open, nothing is sent and 0 is
                        // returned.
                        if (m_winusb != null && !m_winusb.m_deviceHandle.IsInvalid)
                        {
                            // Example: the 20-byte TIME payload from SetClock gives 2 + 12 + 20 =
                            // 34 bytes.
                            int total = 2 + size + length;
                            byte[] buf = new byte[total];
                            // Two prefix bytes come before the header.
                            buf[0] = 2;
                            buf[1] = 2;  // S2253XU_COMMAND_OVERLAY
                            Marshal.Copy(pos, buf, 2, size);
                            // The payload follows the header; a null data with a nonzero length
                            // leaves zeros there.
                            if (data != null) Buffer.BlockCopy(data, 0, buf, 2 + size, length);
                            // Sent through the WinUSB interface handle held by m_winusb.
                            return SendBulkOut(m_winusb.m_winusbHandle, buf, (uint)total);
                        }
                        else
                            return 0;
                    }
                    finally
                    {
                        if (pos != IntPtr.Zero)
                            Marshal.FreeHGlobal(pos);
                    }
                default:
                    return (int)ErrorType.Unspecified;
            }
        }

        /// <summary>
        /// Move overlay buffer on S2263 encoders
        /// </summary>
        /// <param name="x">Pixel x offset from top left</param>
        /// <param name="y">Pixel y offset from top left</param>
        /// <param name="alpha">Set transparency level 0 is full transparent, 8 no transparent</param>
        /// <param name="stream">Stream 0 is record and 1 is preview</param>
        /// <param name="channel">Zero through 15 are overlay buffers</param>
        /// <returns>Status 0 is OK</returns>
        public int OverlayMove(int x, int y, int alpha, int stream, int channel)
        {
            // A move is encoded as length 3 with no payload; only x, y and alpha are used.
            if (m_type == BoardType.S2263)
                return OverlayData(null!, 3, x, y, alpha, stream, channel);
            return (int)ErrorType.Unspecified;
        }

        /// <summary>
        /// Show or hide overlay buffer on S2263 encoders
        /// </summary>
        /// <param name="visible">1 shows and 0 hides the overlay</param>
        /// <param name="stream">Stream 0 is record and 1 is preview</param>
        /// <param name="channel">Zero through 15 are overlay buffers</param>
        /// <returns>Status 0 is OK</returns>
        public int OverlayShow(int visible, int stream, int channel)
        {
            // Show or hide is encoded as length 0 or 1 with no payload, so only the low bit of
            // visible is kept.
            if (m_type == BoardType.S2263)
                return OverlayData(null!, visible & 1, 0, 0, 0, stream, channel);
            return (int)ErrorType.Unspecified;
        }

        /// <summary>
        /// Built in monospaced font overlay for S2253 and S2263 encoders
        /// </summary>
        /// <param name="text">Text to be displayed</param>
        /// <param name="mode">Combination of OverlayMode flags: bits 0-1 font size (0 off), bits 2-3 backing mode,
        /// bits 4-7 date format and bits 8-9 seconds mode</param>
        /// <param name="x">Pixels in x axis</param>
        /// <param name="y">Pixels in y axis</param>
        /// <param name="stream">Stream 0 is record and 1 is preview</param>
        /// <returns>Status 0 is OK</returns>
        public int OverlayText(string text, int mode, int x, int y, int stream)
        {
            switch (m_type)
            {
                case BoardType.S2253:
                    // The S2253 OSD takes the font bits as its on and size field.
                    S2253Osd osd = new()
                    {
                        osdOn = mode & 3
                    };
                    // Stream numbers map to driver channels the same way as in OverlayData.
                    switch (stream)
                    {
                        case 0: osd.osdChan = 1; break;
                        case 1: osd.osdChan = 2; break;
                        case 2: osd.osdChan = 0; break;
                        case 3: osd.osdChan = 3; break;
                    }
                    osd.osdBmp = 0;
                    // Background bits 2-3 go to transparent; the position is fixed at top and the
                    // date order at 2.
                    osd.transparent = (mode >> 2) & 3;
                    osd.positionTop = 1;
                    osd.ddmm = 2;
                    // year2 keeps only mode bit 5, as 0 or 2, and fraction turns on for any
                    // seconds mode. Example: mode 0x13A gives osdOn 2, transparent 2, year2 2 and
                    // fraction 1.
                    osd.year2 = (mode >> 4) & 2;
                    osd.fraction = (((mode >> 8) & 3) > 0) ? 1 : 0;
                    osd.xOffset = x;
                    osd.yOffset = y;
                    // Text longer than the 160-character field is cut when marshalled.
                    osd.line = text;
                    return SetS2253Osd(ref osd);
                case BoardType.S2263:
                    // The S2263 payload is the tag TEXT, the two low mode bytes and the ASCII
                    // text. "AB" with mode 0x13A becomes T E X T 0x3A 0x01 'A' 'B', 8 bytes, sent
                    // as overlay channel 0.
                    int length = 6 + text.Length;
                    byte[] data = new byte[length];
                    data[0] = (byte)'T';
                    data[1] = (byte)'E';
                    data[2] = (byte)'X';
                    data[3] = (byte)'T';
                    data[4] = (byte)(mode & 0xFF);
                    data[5] = (byte)((mode >> 8) & 0xFF);
                    Buffer.BlockCopy(Encoding.ASCII.GetBytes(text), 0, data, 6, text.Length);
                    return OverlayData(data, length, x, y, 0, stream, 0);
            }
            return (int)ErrorType.Unspecified;
        }

        /// <summary>
        /// Create a 32bit bitmap image of styled text.
        /// </summary>
        /// <param name="text">Text to be displayed</param>
        /// <param name="fontName">Font name</param>
        /// <param name="fontSize">Size in points</param>
        /// <param name="style">Combination of OverlayStyle flags</param>
        /// <param name="alpha">Transparency level of the shaded outline</param>
        /// <returns>Memory buffer to send to overlay</returns>
        public byte[]? GetStyledTextOverlayBuffer(string text, string fontName, int fontSize, int style, int alpha)
        {
            // Width and height always get 4 extra pixels, because wrapCenter is fixed to true.
            bool wrapCenter = true;
            byte[]? ret = null;

            FontStyle fontStyle = FontStyle.Regular;
            fontStyle |= (style & (int)OverlayStyle.Bold) > 0 ? FontStyle.Bold : 0;
            fontStyle |= (style & (int)OverlayStyle.Italic) > 0 ? FontStyle.Italic : 0;
            fontStyle |= (style & (int)OverlayStyle.Underline) > 0 ? FontStyle.Underline : 0;
            bool outlineBlur = Convert.ToBoolean(style & (int)OverlayStyle.Outline);
            bool shadowBlur = Convert.ToBoolean(style & (int)OverlayStyle.Shadow);


            // The text becomes a path at the origin, drawn with the font size in path units.
            GraphicsPath graphicsPath = new GraphicsPath(FillMode.Winding);
            graphicsPath.AddString(text, new FontFamily(fontName), (int)fontStyle, fontSize * 1.0f, new PointF(0.0f, 0.0f), new StringFormat());
            // The bounds may start right of or below the origin, so their offset is added to the
            // size.
            RectangleF rectangle = graphicsPath.GetBounds();

            // Example: bounds with X = 2 and Width = 50.6 give 2 + 50 + 4 = 56 pixels.
            int width = (int)rectangle.X + (int)rectangle.Width + (outlineBlur || shadowBlur || wrapCenter ? 4 : 0);
            int height = (int)rectangle.Y + (int)rectangle.Height + (outlineBlur || shadowBlur || wrapCenter ? 4 : 0);

            // Create Text Bitmap
            using (Bitmap bmp = new Bitmap(width, height, PixelFormat.Format32bppArgb))
            {
                // The ARGB bitmap starts fully transparent, so only the strokes and fill below
                // carry colour.
                using (Graphics graphics = Graphics.FromImage(bmp))
                {
                    graphics.InterpolationMode = InterpolationMode.Low;
                    graphics.CompositingQuality = CompositingQuality.HighSpeed;
                    graphics.SmoothingMode = SmoothingMode.HighQuality;
                    graphics.TextRenderingHint = TextRenderingHint.SingleBitPerPixel;
                    graphics.PixelOffsetMode = PixelOffsetMode.None;
                    // The Shadow flag strokes the path in opaque black, 1 + size/9 pixels wide;
                    // fontSize 18 gives 3.
                    if (shadowBlur)
                    {
                        Pen blurpen = new Pen(Color.Black, 1 + fontSize / 9.0f)
                        {
                            LineJoin = LineJoin.Round
                        };
                        graphics.DrawPath(blurpen, graphicsPath);
                        blurpen.Dispose();
                    }
                    // The Outline flag strokes in black with alpha scaled from 0-8 to 0-255 and
                    // width size/9: alpha 4 gives 127, and fontSize 18 gives a width of 2.
                    if (outlineBlur)
                    {
                        Pen shadowpen = new Pen(new SolidBrush(Color.FromArgb((int)((alpha / 8.0f) * 255.0f), 0, 0, 0)), (1.0f * fontSize) / 9.0f)
                        {
                            LineJoin = LineJoin.Round
                        };
                        graphics.DrawPath(shadowpen, graphicsPath);
                        shadowpen.Dispose();
                    }

                    // The white fill goes on last, so it covers the inner halves of the strokes.
                    SolidBrush brush = new SolidBrush(Color.White);
                    graphics.FillPath(brush, graphicsPath);
                    brush.Dispose();
                    graphicsPath.Dispose();

                    using (MemoryStream memory = new MemoryStream())
                    {
                        // Saved as a complete BMP file, headers included, and returned as bytes.
                        bmp.Save(memory, ImageFormat.Bmp);
                        ret = memory.ToArray();
                    }

                }
            }
            return ret!;
        }

        public int OverlayStyledText(string text, string fontName, int fontSize, int style, int x, int y, int alpha, int stream, int channel)
        {
            // alpha shades the outline and also sets the overlay transparency.
            byte[] data = GetStyledTextOverlayBuffer(text, fontName, fontSize, style, alpha)!;
            return OverlayData(data, data.Length, x, y, alpha, stream, channel);
        }

        /// <summary>
        /// Passed by reference to IS2253Cfg.GetOsd and SetOsd. The layout is sequential with a
        /// fixed 160-character UTF-16 text field, so field order and size are part of the driver
        /// interface.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        private struct S2253Osd
        {
            internal int osdOn;
            internal int osdChan;
            internal int osdBmp;
            internal int transparent;
            internal int positionTop;   /* Bottom or top display line */
            internal int ddmm;          /* Month Day Year format: 0, default */
            internal int year2;         /* Year two byte range: 0 - 3 */
            internal int fraction;      /* Fraction display: 0 not displayed 1 displayed. */
            internal int xOffset;       /* Set the horizontal start position for display */
            internal int yOffset;       /* Set the vertical start position for display */
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 160)]
            internal string line;       /* Set the OSD text */
        };

        /// <summary>
        /// Four bytes followed by three ints, 16 bytes in all, passed by reference ahead of the
        /// overlay data in SetOverlayImage.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct S2253Ovl
        {
            /* COMMAND STRUCT OVERLAY IMAGE USED FOR BOTH TIME STAMP AND OVERLAY */
            internal byte id;           /* Bits 0-2 channel id: preview, record, output */
            internal byte transparent;  /* 0-8 transparency, 8 no transparent, 0 obscured */
            internal byte update;       /* Bits 0 move and bits 1 erase these two ids only */
            internal byte channel;      /* Lowest and bottom 3 bits weird overlay line and video channel of the two preview channels */
            internal int xOffset;       /* Set the horizontal start position for display */
            internal int yOffset;       /* Set the vertical start position for display */
            internal int length;        /* Size of overlay data buffer that follows the command structure */
        };

        /// <summary>
        /// Copied raw into the bulk message after the two prefix bytes; 12 bytes with padding.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct S2263Ovl
        {
            /* COMMAND STRUCT OVERLAY IMAGE USED FOR BOTH TIME STAMP AND OVERLAY */
            internal int length;        /* Size of overlay data buffer that follows the command structure */
            internal byte id;           /* Bits 0-3 overlay buffer and bits 4-5 stream 0 record, 1 preview */
            internal byte alpha;        /* 0-8 transparency, 8 no transparent, 0 totally transparent or obscures */
            internal short x;           /* Set the horizontal start position for display */
            internal short y;           /* Set the vertical start position for display */
        };

        /// <summary>
        /// Marshals to 16 bytes, with padding after usec; SetClock sends it to S2253 by reference
        /// and to S2263 as raw bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct TimeStamp
        {
            internal ulong sec;     /* Using univeral time as integer */
            internal uint usec;     /* Truncated fraction */
        };

        /// <summary>
        /// COM interface cast from the S2253 capture filter. Method order is vtable order, so
        /// members must not be reordered; PreserveSig returns each HRESULT as an int for the
        /// helpers to pass on.
        /// </summary>
        [ComImport]
        [SuppressUnmanagedCodeSecurity]
        [Guid("38EBBC00-0569-4351-90A7-87EC39EE6126")]
        [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
        private interface IS2253Cfg
        {
            [PreserveSig]
            int SetBitrate(int bitrate);
            [PreserveSig]
            int GetBitrate(out int bitrate);
            [PreserveSig]
            int SetClock([In] ref TimeStamp clock);
            [PreserveSig]
            int GetClock(ref TimeStamp clock);
            [PreserveSig]
            int SetOsd([In] ref S2253Osd osd);
            [PreserveSig]
            int GetOsd(ref S2253Osd osd);
            [PreserveSig]
            int SetParam(int param, int val);
            [PreserveSig]
            int GetParam(int param, out int val);
            /// <summary>
            /// The caller allocates the array, and the driver fills it with UTF-16 code units.
            /// </summary>
            [PreserveSig]
            int GetSerialNumber([Out][MarshalAs(UnmanagedType.LPArray, ArraySubType = UnmanagedType.U2)] byte[] serial);
            [PreserveSig]
            int GetParamExt(int param, int size, out byte[] data);
            [PreserveSig]
            int WaitGpioHigh(int timeout, out int[] res);
            [PreserveSig]
            int WaitGpioLow(int timeout, out int[] res);
            [PreserveSig]
            int WaitGpioChange(int timeout, out int[] res);
            [PreserveSig]
            int SetMp4fParams(int idx, S2253Mp4fType type);
            /// <summary>
            /// The overlay header and the data array are both marshalled in for the call.
            /// </summary>
            [PreserveSig]
            int SetOverlayImage([In] ref S2253Ovl ovl, [In][MarshalAs(UnmanagedType.LPArray, ArraySubType = UnmanagedType.U1)] byte[] data);
            [PreserveSig]
            int SetParamExt(int param, int size, byte[] data);
            [PreserveSig]
            int SetTsAudio(int idx, AudioMode aud);
        };

        #region GUIDs

        /// <summary>
        /// KS topology node type that ExtensionUnitControl looks for.
        /// </summary>
        private static readonly Guid DeviceSpecific = new Guid(2484894400u, (ushort)50521, (ushort)4560, (byte)138, (byte)43, (byte)0, (byte)160, (byte)201, (byte)37, (byte)90, (byte)193);
        /// <summary>
        /// Interface class GUID that Open passes to GetWinusbPath.
        /// </summary>
        private static readonly Guid OsrDeviceInterface = new Guid(4122494497u, (ushort)31727, (ushort)18130, (byte)152, (byte)174, (byte)243, (byte)36, (byte)160, (byte)113, (byte)64, (byte)129);
        /// <summary>
        /// Custom subtype of the S2253 record stream; its first four bytes also become the
        /// biCompression code.
        /// </summary>
        private static readonly Guid MediaSubTypeH4ts = new Guid(1398027336, (short)0, (short)16, (byte)128, (byte)0, (byte)0, (byte)170, (byte)0, (byte)56, (byte)155, (byte)113);

        #endregion
    }
}
