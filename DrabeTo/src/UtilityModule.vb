Imports DrabeTo
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Sockets
Imports System.Text
Imports VideoLibrary

''' <summary>
''' WPF value converter that turns a bound value into display text. The value is parsed as a Double,
''' so numeric values and numeric strings both work. NaN and unparseable input share the Text5100
''' result, and either infinity gives Text5101. A finite number is formatted with one of four format
''' strings chosen by the converter parameter.
''' </summary>
Public Class Conv_NumberToString
    Implements System.Windows.Data.IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
        Dim val_double As Double = Double.NaN

        ' The Object value is implicitly converted to String for TryParse, so a Nothing value
        ' fails to parse and falls through to the Text5100 branch below.
        If Double.TryParse(value, val_double) Then
            If Double.IsNaN(val_double) Then
                Return aaa.ado.Text5100()
            ElseIf Double.IsInfinity(val_double) Then
                Return aaa.ado.Text5101()
            Else
                Dim par_i As Integer
                ' The parameter usually arrives from markup as text. For example, "2" parses to 2
                ' and selects the Text5104 format, while a missing or non-numeric parameter gives
                ' the plain ToString output.
                If Integer.TryParse(parameter, par_i) Then
                    Select Case par_i
                        Case 0
                            Return val_double.ToString(aaa.ado.Text5102())
                        Case 1
                            Return val_double.ToString(aaa.ado.Text5103())
                        Case 2
                            Return val_double.ToString(aaa.ado.Text5104())
                        Case 3
                            Return val_double.ToString(aaa.ado.Text5105())
                        ' Integers outside 0 to 3 are not an error; they fall back to the default
                        ' Double formatting.
                        Case Else
                            Return val_double.ToString()
                    End Select
                Else
                    Return val_double.ToString()
                End If
            End If
        Else
            Return aaa.ado.Text5100()
        End If
    End Function

    ''' <summary>
    ''' There is no reverse conversion. Edits flowing back through a two-way binding produce
    ''' Nothing.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

''' <summary>
''' Converter for several toggles bound to one source value. A toggle is on when the source equals
''' that toggle's parameter, and turning a toggle on writes its parameter back to the source.
''' </summary>
Public Class Conv_IsParamToBoolean
    Implements System.Windows.Data.IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
        ' Both operands are checked for Nothing first, so a missing value or parameter gives
        ' False. The comparison itself is late-bound, so VB conversion rules apply when the two
        ' Objects have different runtime types.
        If value IsNot Nothing AndAlso parameter IsNot Nothing AndAlso value = parameter Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
        ' An unchecked toggle returns Binding.DoNothing, which leaves the source untouched.
        ' Without this, switching one toggle off would overwrite the value that another toggle
        ' just set.
        If Not CBool(value) Then
            Return Windows.Data.Binding.DoNothing
        End If
        Return parameter
    End Function
End Class

''' <summary>
''' Stateless shared helpers for body-measure and unit conversions. None of them validate input, so
''' zero or negative arguments simply flow through the Double arithmetic.
''' </summary>
Public Class ConversionUtilities
    ''' <summary>
    ''' Centimetres are turned into metres before squaring. For example, 70 kg at 175 cm gives 70 /
    ''' (1.75 * 1.75) ≈ 22.86. A zero height divides by zero, which yields Infinity, or NaN when the
    ''' weight is also zero.
    ''' </summary>
    Public Shared Function BMI_Calculator(Weight_kg As Double, Height_cm As Double) As Double
        Return Weight_kg / ((Height_cm / 100) * (Height_cm / 100))
    End Function

    Public Shared Function BMI_Calculator_Imperial(Weight_lb As Double, Height_inch As Double) As Double
        ' Imperial form uses the 703 factor to match the metric scale. For example, 154 lb at 69
        ' in gives 154 / 4761 * 703 ≈ 22.74.
        Return (Weight_lb / (Height_inch * Height_inch)) * 703
    End Function

    ''' <summary>
    ''' The two mass factors are rounded, so a round trip is not exact: 1 kg becomes 2.20462 lb and
    ''' then about 0.999998 kg.
    ''' </summary>
    Public Shared Function KgToLbConverter(kg_val As Double) As Double
        Return kg_val * 2.20462
    End Function

    Public Shared Function LbToKgConverter(lb_val As Double) As Double
        Return lb_val * 0.453592
    End Function

    ''' <summary>
    ''' 30.48 equals 12 * 2.54, which keeps this consistent with the inch and foot converters below.
    ''' </summary>
    Public Shared Function FtToCmConverter(ft_val As Double) As Double
        Return ft_val * 30.48
    End Function

    Public Shared Function FtToInchConverter(ft_val As Double) As Double
        Return ft_val * 12
    End Function

    Public Shared Function InchToCmConverter(inch_val As Double) As Double
        Return inch_val * 2.54
    End Function

    Public Shared Function InchToFtConverter(inch_val As Double) As Double
        Return inch_val / 12
    End Function

    Public Shared Function CmToInchConverter(cm_val As Double) As Double
        Return cm_val / 2.54
    End Function

    Public Shared Function CmToFtConverter(cm_val As Double) As Double
        Return cm_val / 30.48
    End Function

    ''' <summary>
    ''' Only TemperatureUnit.F changes the value; C and any other unit return the Celsius input
    ''' unchanged. For example, 25 °C becomes 25 * 1.8 + 32 = 77.
    ''' </summary>
    Public Shared Function CelsiusToOther(c_val As Double, unit As TemperatureUnit) As Double
        Dim result As Double

        Select Case unit
            Case TemperatureUnit.C
                result = c_val
            Case TemperatureUnit.F
                result = c_val * 1.8 + 32
            Case Else
                result = c_val
        End Select

        Return result
    End Function
End Class

''' <summary>
''' Shared helpers for splitting path strings, classifying files by suffix, measuring and formatting
''' sizes, and picking or loading images. The string helpers work on text only and never touch the
''' file system.
''' </summary>
Public Class FileFolderUtilities
    Public Shared Function GetFileRoot(ByVal path As String) As String
        If String.IsNullOrWhiteSpace(path) Then
            Return String.Empty
        End If

        ' The separator is searched in a copy where every Text5106 is replaced by Text5107, but
        ' the substring is cut from the original path. A separator at index 0, or no separator at
        ' all, returns the whole path.
        Dim pos1 = path.Replace(aaa.ado.Text5106(), aaa.ado.Text5107()).LastIndexOf(aaa.ado.Text5107())
        If pos1 > 0 Then
            Return path.Substring(0, pos1)
        Else
            Return path
        End If
    End Function

    Public Shared Function GetFileNameWithExtension(ByVal path As String) As String
        If String.IsNullOrWhiteSpace(path) Then
            Return String.Empty
        End If

        Dim pos1 = path.Replace(aaa.ado.Text5106(), aaa.ado.Text5107()).LastIndexOf(aaa.ado.Text5107())
        If pos1 > 0 Then
            ' Adding 1 skips the separator itself, so only the trailing name is returned.
            Return path.Substring(pos1 + 1)
        Else
            Return path
        End If
    End Function

    Public Shared Function GetFileName(ByVal path As String) As String
        If String.IsNullOrWhiteSpace(path) Then
            Return String.Empty
        End If

        Dim name1 As String = GetFileNameWithExtension(path)

        ' Because the test is pos1 > 0, a name whose only Text5108 marker is its first character
        ' is returned whole rather than as an empty string.
        Dim pos1 = name1.LastIndexOf(aaa.ado.Text5108())
        If pos1 > 0 Then
            Return name1.Substring(0, pos1)
        Else
            Return name1
        End If
    End Function

    Public Shared Function GetFilePathWithoutExtension(ByVal path As String) As String
        If String.IsNullOrWhiteSpace(path) Then
            Return String.Empty
        End If

        ' Unlike GetFileName, this searches the full path and keeps the directory part in the
        ' result.
        Dim pos1 = path.LastIndexOf(aaa.ado.Text5108())
        If pos1 > 0 Then
            Return path.Substring(0, pos1)
        Else
            Return path
        End If
    End Function

    Public Shared Function GetFileSize(path As String) As Long
        ' FileInfo.Length throws when the file does not exist. Callers must catch that or check
        ' existence first.
        Dim file As New FileInfo(path)
        Return file.Length
    End Function

    ''' <summary>
    ''' Matching is case-insensitive through ToLower, and the first suffix that matches in this
    ''' order decides the type. An empty or whitespace name is reported as Folder; any unmatched
    ''' suffix is reported as Other.
    ''' </summary>
    Public Shared Function GetFileType(filename As String) As FileTypes
        If String.IsNullOrWhiteSpace(filename) Then
            Return FileTypes.Folder
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5109()) Then
            Return FileTypes.TextFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5110()) Then
            Return FileTypes.TextFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5111()) Then
            Return FileTypes.TextFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5112()) Then
            Return FileTypes.TextFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5113()) Then
            Return FileTypes.AudioFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5114()) Then
            Return FileTypes.AudioFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5115()) Then
            Return FileTypes.VideoFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5116()) Then
            Return FileTypes.VideoFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5117()) Then
            Return FileTypes.VideoFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5118()) Then
            Return FileTypes.DataFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5119()) Then
            Return FileTypes.DataFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5120()) Then
            Return FileTypes.DataFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5121()) Then
            Return FileTypes.ImageFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5122()) Then
            Return FileTypes.ImageFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5123()) Then
            Return FileTypes.ImageFile
        ElseIf filename.ToLower.EndsWith(aaa.ado.Text5124()) Then
            Return FileTypes.ImageFile
        Else
            Return FileTypes.Other
        End If
    End Function

    Public Shared Function GetFileExtension(path As String) As String
        If String.IsNullOrWhiteSpace(path) Then
            Return String.Empty
        End If

        Dim name1 = GetFileNameWithExtension(path)
        ' When the marker is found, the returned extension includes the marker character itself.
        Dim ext_point = name1.LastIndexOf(aaa.ado.Text5108())
        If ext_point > 0 Then
            Return name1.Substring(ext_point)
        Else
            Return path
        End If
    End Function

    ''' <summary>
    ''' Sums file lengths recursively through every subdirectory. A directory that does not exist
    ''' counts as 0. Exceptions from GetFiles or GetDirectories, for example on an inaccessible
    ''' folder, are not caught here.
    ''' </summary>
    Public Shared Function GetDirectorySize(ByVal d As DirectoryInfo) As Long
        Dim folderSize As Long = 0

        If Not d.Exists Then
            Return folderSize
        End If

        Dim fis() As FileInfo = d.GetFiles()
        For Each fi As FileInfo In fis
            folderSize += fi.Length
        Next

        Dim dis() As DirectoryInfo = d.GetDirectories()
        For Each di As DirectoryInfo In dis
            folderSize += GetDirectorySize(di)
        Next

        Return folderSize
    End Function

    ''' <summary>
    ''' Picks the largest unit whose 1024-power threshold the size reaches. B and KB are rounded to
    ''' whole numbers, while MB, GB and TB keep one decimal. Sizes of 1024^5 bytes or more return
    ''' Nothing.
    ''' </summary>
    Public Shared Function ConvertSize(fileSize As Long) As String
        Dim result As String

        Dim k As Long = 1024
        Dim m As Long = 1048576
        Dim g As Long = 1073741824
        Dim t As Long = 1099511627776
        Dim p As Long = 1125899906842624
        Dim cvt_byte As Double
        Dim trim_c() As Char = {"0"c, "."c}

        If fileSize < k Then
            cvt_byte = ConvertBytes(fileSize, FileSizeUnits.B)
            ' ConvertBytes reports an undefined unit with -1, and that becomes a Nothing result
            ' here.
            If cvt_byte = -1 Then Return Nothing
            Format(fileSize, aaa.ado.Text5125()).TrimEnd(trim_c)
            ' Math.Round rounds midpoints to even by default. For example, 2560 bytes reaches the
            ' KB branch as 2.5 and is shown as 2.
            result = CStr(Math.Round(cvt_byte)) + aaa.ado.Text5126()
        ElseIf fileSize >= k And fileSize < m Then
            cvt_byte = ConvertBytes(fileSize, FileSizeUnits.KB)
            If cvt_byte = -1 Then Return Nothing
            Format(fileSize, aaa.ado.Text5125()).TrimEnd(trim_c)
            result = CStr(Math.Round(cvt_byte)) + aaa.ado.Text5127()
        ElseIf fileSize >= m And fileSize < g Then
            cvt_byte = ConvertBytes(fileSize, FileSizeUnits.MB)
            If cvt_byte = -1 Then Return Nothing
            Format(fileSize, aaa.ado.Text5125()).TrimEnd(trim_c)
            ' For example, 1572864 bytes is 1572864 / 1048576 = 1.5 and is shown as 1.5 followed
            ' by Text5128.
            result = CStr(Math.Round(cvt_byte, 1)) + aaa.ado.Text5128()
        ElseIf fileSize >= g And fileSize < t Then
            cvt_byte = ConvertBytes(fileSize, FileSizeUnits.GB)
            If cvt_byte = -1 Then Return Nothing
            Format(fileSize, aaa.ado.Text5125()).TrimEnd(trim_c)
            result = CStr(Math.Round(cvt_byte, 1)) + aaa.ado.Text5129()
        ElseIf fileSize >= t And fileSize < p Then
            cvt_byte = ConvertBytes(fileSize, FileSizeUnits.TB)
            If cvt_byte = -1 Then Return Nothing
            Format(fileSize, aaa.ado.Text5125()).TrimEnd(trim_c)
            result = CStr(Math.Round(cvt_byte, 1)) + aaa.ado.Text5130()
        Else
            Return Nothing
        End If

        Return result
    End Function

    Public Shared Function ConvertBytes(ByVal bytes As Long, ByVal units As FileSizeUnits) As Double
        If [Enum].IsDefined(GetType(FileSizeUnits), units) Then
            ' The enum's numeric value is used as the power of 1024. So B, KB, MB, GB and TB must
            ' map to 0 through 4 for ConvertSize to get the figures it expects.
            Return bytes / System.Math.Pow(1024, units)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Shows an open-file dialog starting in the user's Personal folder. The dialog requires an
    ''' existing file and path. Cancelling returns an empty string instead of Nothing.
    ''' </summary>
    Public Shared Function SelectImagePath(Optional filters As String = "") As String
        Dim fix_dlg As New Windows.Forms.OpenFileDialog With {.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal), .ValidateNames = True, .CheckFileExists = True, .CheckPathExists = True}

        If String.IsNullOrWhiteSpace(filters) Then
            ' With no filter supplied, the filter is built from the localized description in app
            ' settings followed by the Text5131 pattern part.
            fix_dlg.Filter = A.AppState.GetAPP_Settings.Strings.Dialog_ImageChooseFiles_Desc & aaa.ado.Text5131()
        Else
            fix_dlg.Filter = filters
        End If

        If fix_dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            Return fix_dlg.FileName
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Any failure while opening or decoding the file yields Nothing, as does a blank path, so
    ''' callers only need a null check.
    ''' </summary>
    Public Shared Function LoadBitmapImage(ByVal filepath As String) As Windows.Media.Imaging.BitmapImage
        If String.IsNullOrWhiteSpace(filepath) Then Return Nothing

        Dim img As Windows.Media.Imaging.BitmapImage = Nothing

        Try
            Using fileStream As New FileStream(filepath, FileMode.Open, FileAccess.Read)
                img = New Windows.Media.Imaging.BitmapImage

                img.BeginInit()
                ' OnLoad makes EndInit read the whole stream immediately. That lets the stream be
                ' disposed at the end of the Using block without leaving an unusable image or a
                ' locked file.
                img.CacheOption = Windows.Media.Imaging.BitmapCacheOption.OnLoad
                img.StreamSource = fileStream
                img.EndInit()

                ' Freezing makes the bitmap read-only, so it can be used from threads other than
                ' the one that loaded it.
                img.Freeze()

                fileStream.Close()
            End Using
        Catch ex As Exception
            img = Nothing
        End Try

        Return img
    End Function

End Class

Namespace Global.A
''' <summary>
''' Small TCP server that answers requests built from the Text6xxx strings and serves camera video,
''' playlists and listings. It listens on all local addresses. An accept callback re-arms itself for
''' every connection, and starting or stopping the server also starts or stops each camera's local
''' stream.
''' </summary>
Friend Module LocalStreamServer
    Private server_listener As TcpListener

    ''' <summary>
    ''' Default listening port, used when StartServer is called without an explicit port.
    ''' </summary>
    Private server_port As Integer = 3333

    Public Property Port As Integer
        Get
            Return server_port
        End Get
        Set(value As Integer)
            ' A TcpListener's port is fixed when it is built. A running server is therefore
            ' stopped and its listener discarded so StartServer creates a new one. The new value
            ' is passed directly because server_port is only updated on the following line.
            If IsRunning Then
                StopServer()
                server_listener = Nothing
                StartServer(value)
            End If
            server_port = value
        End Set
    End Property

    Public ReadOnly Property IsRunning As Boolean
        Get
            ' Running means a listener exists and its socket is currently bound.
            Return server_listener IsNot Nothing AndAlso server_listener.Server IsNot Nothing AndAlso server_listener.Server.IsBound
        End Get
    End Property

    Public Sub StartServer(Optional listen_port As Integer = -1)
        Try
            ' The listener is created lazily. An existing listener keeps its original port, and a
            ' listen_port of -1 means "use Port".
            If server_listener Is Nothing Then
                server_listener = New TcpListener(Net.IPAddress.Any, If(listen_port = -1, Port, listen_port))
            End If

            ' Start and the first accept are skipped when the socket is already bound, so calling
            ' this twice does not rebind.
            If server_listener.Server IsNot Nothing AndAlso Not server_listener.Server.IsBound Then
                server_listener.Start()
                server_listener.BeginAcceptTcpClient(AddressOf AcceptClientCallback, server_listener)
            End If

            ' Each camera in VideoModule.VM_Cameras has its local stream started on every call,
            ' even when the listener was already running.
            For Each cam As Camera In VideoModule.VM_Cameras
                cam.StartLocalStreamAsync()
            Next
        Catch ex As Net.Sockets.SocketException
            Windows.MessageBox.Show(aaa.ado.Text6000() & Port.ToString() & aaa.ado.Text6001())
        End Try
    End Sub

    ''' <summary>
    ''' The listener object is kept after Stop, so a later StartServer reuses it on the same port.
    ''' </summary>
    Public Sub StopServer()
        If server_listener IsNot Nothing AndAlso server_listener.Server IsNot Nothing AndAlso server_listener.Server.IsBound Then
            server_listener.Stop()
        End If

        For Each cam As Camera In VideoModule.VM_Cameras
            cam.StopLocalStreamAsync()
        Next
    End Sub

    Private Sub SendResponseHeader(client As TcpClient, status As String, content_type As String, Optional content_length As Integer = -1)
        ' The header is assembled from the Text600x pieces. A content_length of -1 puts Text6005
        ' where a length line would go, for open-ended streams. A status equal to Text6007 appends
        ' Text6008 instead of Text6009.
        client.Client.Send(Encoding.UTF8.GetBytes(aaa.ado.Text6002() & status & aaa.ado.Text6003() & content_type & aaa.ado.Text6004() &
                (If(content_length = -1, aaa.ado.Text6005(), aaa.ado.Text6006() + content_length.ToString())) & aaa.ado.Text6004() &
                (If(status = aaa.ado.Text6007(), aaa.ado.Text6008(), aaa.ado.Text6009())) & aaa.ado.Text6004()))
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread for each accepted connection. If the server has stopped, the
    ''' callback returns before EndAcceptTcpClient.
    ''' </summary>
    Private Sub AcceptClientCallback(async_result As IAsyncResult)
        Try
            If server_listener Is Nothing OrElse server_listener.Server Is Nothing OrElse Not server_listener.Server.IsBound Then
                Return
            End If

            Dim binary_client As TcpClient = server_listener.EndAcceptTcpClient(async_result)

            ' The next accept is armed before this client is served, so a long-running video
            ' stream does not block new connections.
            server_listener.BeginAcceptTcpClient(AddressOf AcceptClientCallback, server_listener)


            ' A single Receive into a 1025-byte buffer is taken as the whole request. Text beyond
            ' that, or arriving in a later segment, is not read.
            Dim buf1(1024) As Byte
            Dim buf1_size As Integer = binary_client.Client.Receive(buf1)
            Dim buf1_s As String = Encoding.UTF8.GetString(buf1, 0, buf1_size)

            ' Splitting on spaces into at most four parts gives the method token, the path and a
            ' third token. The fourth part holds everything after them, which is where the
            ' credential text is searched.
            Dim sstr1() As String = buf1_s.Split(New Char() {" "c}, 4)

            If sstr1(0).ToUpper() <> aaa.ado.Text6010() Then
                SendResponseHeader(binary_client, aaa.ado.Text6011(), aaa.ado.Text6012(), 0)
                binary_client.Close()
                Return
            End If

            ' Credentials are required when either the username or the password is set. The
            ' expected token is the Base64 of UTF-8 username + Text6013 + password, prefixed with
            ' Text6014, and it may appear anywhere in the request remainder.
            If Not String.IsNullOrWhiteSpace(AppState.GetAPP_Settings.ServerUsername) Or Not String.IsNullOrWhiteSpace(AppState.GetAPP_Settings.ServerPassword) Then
                Dim lpass1 As String =
                Convert.ToBase64String(Encoding.UTF8.GetBytes(AppState.GetAPP_Settings.ServerUsername & aaa.ado.Text6013() & AppState.GetAPP_Settings.ServerPassword))

                If Not sstr1(3).Contains(aaa.ado.Text6014() & lpass1) Then
                    SendResponseHeader(binary_client, aaa.ado.Text6007(), aaa.ado.Text6012(), 0)
                    binary_client.Close()
                    Return
                End If
            End If

            Dim url1 As String = sstr1(1)

            If url1.StartsWith(aaa.ado.Text6015()) AndAlso url1.EndsWith(aaa.ado.Text6016()) Then
                ' Substring(7, ...) takes the serial from index 7 up to the last '.'. For example,
                ' if the last '.' is at index 12, the serial is the five characters from index 7
                ' to 11.
                Dim cam_sn As String = url1.Substring(7, url1.LastIndexOf("."c) - 7)
                Dim cam As Camera = VideoModule.VM_Cameras.Where(Function(w_cam) w_cam.SerialNumber = cam_sn).FirstOrDefault()

                If cam IsNot Nothing Then
                    SendResponseHeader(binary_client, aaa.ado.Text6017(), aaa.ado.Text6018(), -1)

                    ' GetVideoData advances last_stream_pos_on_server and fills the buffer. A size
                    ' of 1 means nothing new yet, so the loop sleeps 20 ms; a size of 0 ends the
                    ' stream.
                    Dim last_stream_pos_on_server As UInt32 = 0
                    ' A buffer of 4194305 bytes is allocated for each streaming client, so a
                    ' single frame cannot exceed that.
                    Dim vframe_bin_buf(4194304) As Byte
                    Dim vframe_size As Integer

                    ' The only exits are a size of 0 or an exception from Send, such as a
                    ' disconnected client, which the outer Catch absorbs.
                    Do
                        cam.GetVideoData(last_stream_pos_on_server, vframe_bin_buf, vframe_size)

                        If vframe_size = 1 Then
                            Threading.Thread.Sleep(20)
                        ElseIf vframe_size = 0 Then
                            binary_client.Close()

                            Exit Do
                        Else
                            ' Each frame is sent as its size in hexadecimal, then Text6004, the
                            ' bytes, and Text6004 again. For example, a 1000-byte frame is
                            ' announced as 3e8.
                            binary_client.Client.Send(Encoding.ASCII.GetBytes(Convert.ToString(vframe_size, 16) & aaa.ado.Text6004()))
                            binary_client.Client.Send(vframe_bin_buf, vframe_size, SocketFlags.None)
                            binary_client.Client.Send(Encoding.ASCII.GetBytes(aaa.ado.Text6004()))
                        End If
                    Loop
                Else
                    SendResponseHeader(binary_client, aaa.ado.Text6019(), aaa.ado.Text6012(), 0)
                    binary_client.Close()
                End If
            ElseIf url1.StartsWith(aaa.ado.Text6015()) AndAlso url1.EndsWith(aaa.ado.Text6020()) Then
                Dim cam_sn As String = url1.Substring(7, url1.LastIndexOf("."c) - 7)

                If VideoModule.VM_Cameras.Where(Function(w_cam) w_cam.SerialNumber = cam_sn).FirstOrDefault() IsNot Nothing Then
                    ' The playlist body embeds the serial twice. Its exact byte length is sent as
                    ' the content length.
                    Dim playlist_text_buf() As Byte = Encoding.ASCII.GetBytes(aaa.ado.Text6021() & cam_sn & aaa.ado.Text6022() & cam_sn & aaa.ado.Text6023())

                    SendResponseHeader(binary_client, aaa.ado.Text6017(), aaa.ado.Text6024(), playlist_text_buf.Length)
                    binary_client.Client.Send(playlist_text_buf)

                    binary_client.Close()
                Else
                    SendResponseHeader(binary_client, aaa.ado.Text6019(), aaa.ado.Text6012(), 0)
                    binary_client.Close()
                End If
            ElseIf url1.StartsWith(aaa.ado.Text6025()) Then
                ' The UTF-8 text returned by B.j() is sent with its exact byte count.
                Dim info_bin_buf() As Byte = Encoding.UTF8.GetBytes(B.j())

                SendResponseHeader(binary_client, aaa.ado.Text6017(), aaa.ado.Text6012(), info_bin_buf.Length)
                binary_client.Client.Send(info_bin_buf)

                binary_client.Close()
            ElseIf url1 = aaa.ado.Text6026() Then
                Dim controls_bin_buf() As Byte = Encoding.UTF8.GetBytes(B.i())

                SendResponseHeader(binary_client, aaa.ado.Text6017(), aaa.ado.Text6027(), controls_bin_buf.Length)
                binary_client.Client.Send(controls_bin_buf)

                binary_client.Close()
            ElseIf url1 = aaa.ado.Text6028() OrElse url1 = aaa.ado.Text6029() Then
                Dim srv_data_string As String = aaa.ado.Text6030()

                Dim cams_desc As List(Of String) = VideoModule.VM_Cameras.Select(Function(w_cam) w_cam.DeviceName).ToList()
                ' Device names are sorted with LogicalStringComparer and then mapped back to
                ' cameras. Cameras sharing a DeviceName all resolve to the first camera with that
                ' name.
                cams_desc.Sort(New DrabeTo.StringUtilities.LogicalStringComparer())

                For Each cam_desc As String In cams_desc
                    Dim cam As Camera = VideoModule.VM_Cameras.Where(Function(w_cam) w_cam.DeviceName = cam_desc).FirstOrDefault()

                    srv_data_string &= aaa.ado.Text6031() & cam.SerialNumber & aaa.ado.Text6032() & cam.DeviceName & aaa.ado.Text6033() & cam.SerialNumber & aaa.ado.Text6034()
                Next

                srv_data_string &= aaa.ado.Text6035()

                Dim srv_data_bin_buf() As Byte = Encoding.UTF8.GetBytes(srv_data_string)

                SendResponseHeader(binary_client, aaa.ado.Text6017(), aaa.ado.Text6012(), srv_data_bin_buf.Length)
                binary_client.Client.Send(srv_data_bin_buf)

                binary_client.Close()
            Else
                ' Any unrecognised path gets the Text6019 status with an empty body.
                SendResponseHeader(binary_client, aaa.ado.Text6019(), aaa.ado.Text6012(), 0)
                binary_client.Close()
            End If
        Catch ex As Exception
            ' Any exception ends handling of this connection silently. The accept already armed
            ' above keeps the server serving other clients.
            Return
        End Try
    End Sub

End Module
End Namespace
