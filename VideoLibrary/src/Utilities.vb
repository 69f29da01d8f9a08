Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace VideoLibrary
Public Module Utilities
    ''' <summary>
    ''' Maps value linearly from the range fromLow-fromHigh onto toLow-toHigh.
    ''' </summary>
    Public Function Map(value As Double, fromLow As Double, fromHigh As Double, toLow As Double, toHigh As Double) As Double
        Return toLow + (value - fromLow) * (toHigh - toLow) / (fromHigh - fromLow)
    End Function

    ''' <summary>
    ''' The ffmpeg arguments that read the camera stream from the local UDP ports (video, and audio
    ''' as 16-bit mono PCM unless audioport is 0) and write it, stream-copied, to each destination:
    ''' udp:// as MPEG-TS, rtmp:// as FLV, anything else as a recording file name with strftime
    ''' fields, cut every segmenttime seconds.
    ''' </summary>
    Public Function SerializeFFMPEGArguments(videoport As Integer, destinations As List(Of String), segmenttime As Integer, audioport As Integer, audiorate As Integer) As String
        Dim args As String = "-hide_banner -loglevel error -fflags +genpts -i udp://127.0.0.1:" & videoport.ToString()
        If audioport <> 0 Then
            args &= " -f s16le -ar " & audiorate.ToString() & " -ac 1 -i udp://127.0.0.1:" & audioport.ToString()
        End If
        For Each destination As String In destinations
            args &= " -map 0:v -c:v copy"
            If audioport <> 0 Then args &= " -map 1:a -c:a aac"
            If destination.StartsWith("udp://", StringComparison.OrdinalIgnoreCase) Then
                args &= " -f mpegts"
            ElseIf destination.StartsWith("rtmp", StringComparison.OrdinalIgnoreCase) Then
                args &= " -f flv"
            Else
                args &= " -f segment -segment_format mpegts -strftime 1 -reset_timestamps 1"
                If segmenttime > 0 Then args &= " -segment_time " & segmenttime.ToString()
            End If
            args &= " """ & destination & """"
        Next
        Return args
    End Function

    ''' <summary>
    ''' Saves raw pixels (bytesPerPixel 3 or 4, BGR order) as a bitmap file. Rows are taken bottom-up
    ''' as a device-independent bitmap holds them unless topdown.
    ''' </summary>
    Public Sub SaveImageUncompressed(ByRef data As Byte(), path As String, height As Integer, width As Integer, bytesPerPixel As Integer, topdown As Boolean)
        Dim format As PixelFormat = If(bytesPerPixel = 3, PixelFormat.Format24bppRgb, PixelFormat.Format32bppRgb)
        Using bmp As New Bitmap(width, height, format)
            Dim locked As BitmapData = bmp.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, format)
            Dim rowlength As Integer = width * bytesPerPixel
            For row As Integer = 0 To height - 1
                Dim source As Integer = If(topdown, row, height - 1 - row) * rowlength
                Marshal.Copy(data, source, locked.Scan0 + row * locked.Stride, rowlength)
            Next
            bmp.UnlockBits(locked)
            bmp.Save(path, ImageFormat.Bmp)
        End Using
    End Sub
End Module
End Namespace
