/*
 * Receives media samples from a DirectShow sample grabber and hands each one to subscribers as a
 * newly copied managed byte array.
 */
using DirectShowLib;
using System;
using System.Runtime.InteropServices;

namespace RenvoLor
{
    public class SampleGrabberCB : ISampleGrabberCB
    {
        public delegate void callback(Byte[] frame, int size);
        public event callback sampleEvent;

        /// <summary>
        /// Copies the sample's valid bytes, per GetActualDataLength, into a new array and raises
        /// sampleEvent. Empty samples or a failed GetPointer raise nothing, and the sample wrapper
        /// is released before S_OK either way.
        /// </summary>
        public int SampleCB(double sampleTime, IntPtr sample)
        {
            //https://docs.microsoft.com/en-us/windows/win32/api/qedit/nf-qedit-isamplegrabbercb-samplecb

            IMediaSample mediaSample = (IMediaSample)Marshal.GetObjectForIUnknown(sample);
            int size = mediaSample.GetActualDataLength();

            if (mediaSample.GetPointer(out var bufferPointer) == WinSDK.S_OK && size > 0)
            {
                byte[] bytes = new byte[size];
                Marshal.Copy(bufferPointer, bytes, 0, size);

                sampleEvent?.Invoke(bytes, size);
            }

            Marshal.ReleaseComObject(mediaSample);

            return WinSDK.S_OK;
        }

        /// <summary>
        /// Buffers are ignored; only SampleCB delivers data.
        /// </summary>
        public int BufferCB(double sampleTime, IntPtr buffer, int bufferLen)
        {
            //https://docs.microsoft.com/en-us/windows/win32/api/qedit/nf-qedit-isamplegrabbercb-buffercb

            return WinSDK.S_OK;
        }
    }
}
