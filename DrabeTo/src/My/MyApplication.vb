Imports System.Runtime.InteropServices
Imports System.Windows

Namespace My

    ''' <summary>
    ''' Members the program reads through My.Application besides those of the compiler's MyApplication.
    ''' </summary>
    Partial Friend Class MyApplication

        ''' <summary>
        ''' The main window of the WPF application (owner of the dialogs).
        ''' </summary>
        Public ReadOnly Property MainWindow As Window
            Get
                Return App.MainMenu
            End Get
        End Property

        ''' <summary>
        ''' The language strings of the settings.
        ''' </summary>
        Public ReadOnly Property Strings As ILanguageStrings
            Get
                Return A.AppState.GetAPP_Settings.Strings
            End Get
        End Property

        Public ReadOnly Property TimeFormat As String
            Get
                Return A.AppState.GetAPP_Settings.TimeFormat
            End Get
        End Property

        Private ReadOnly _janitor As New Janitor

        ''' <summary>
        ''' Keeps the processes the program starts (copies, explorer) and ends them with the program.
        ''' </summary>
        Public ReadOnly Property Janitor As Janitor
            Get
                Return _janitor
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Puts the processes it is given into one Windows job object that kills them when the program
    ''' ends (the job handle is closed by the system when the process exits).
    ''' </summary>
    Friend Class Janitor

        Private _job As IntPtr

        Public Sub AddProcess(processHandle As IntPtr)
            If _job = IntPtr.Zero Then
                _job = CreateJobObject(IntPtr.Zero, Nothing)
                Dim info As New JOBOBJECT_EXTENDED_LIMIT_INFORMATION
                info.BasicLimitInformation.LimitFlags = JOB_OBJECT_LIMIT_KILL_ON_JOB_CLOSE
                Dim length = Marshal.SizeOf(GetType(JOBOBJECT_EXTENDED_LIMIT_INFORMATION))
                Dim ptr = Marshal.AllocHGlobal(length)
                Try
                    Marshal.StructureToPtr(info, ptr, False)
                    SetInformationJobObject(_job, JobObjectExtendedLimitInformation, ptr, CUInt(length))
                Finally
                    Marshal.FreeHGlobal(ptr)
                End Try
            End If
            AssignProcessToJobObject(_job, processHandle)
        End Sub

        Private Const JOB_OBJECT_LIMIT_KILL_ON_JOB_CLOSE As UInteger = &H2000
        Private Const JobObjectExtendedLimitInformation As Integer = 9

        <StructLayout(LayoutKind.Sequential)>
        Private Structure JOBOBJECT_BASIC_LIMIT_INFORMATION
            Public PerProcessUserTimeLimit As Long
            Public PerJobUserTimeLimit As Long
            Public LimitFlags As UInteger
            Public MinimumWorkingSetSize As UIntPtr
            Public MaximumWorkingSetSize As UIntPtr
            Public ActiveProcessLimit As UInteger
            Public Affinity As UIntPtr
            Public PriorityClass As UInteger
            Public SchedulingClass As UInteger
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Private Structure IO_COUNTERS
            Public ReadOperationCount As ULong
            Public WriteOperationCount As ULong
            Public OtherOperationCount As ULong
            Public ReadTransferCount As ULong
            Public WriteTransferCount As ULong
            Public OtherTransferCount As ULong
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Private Structure JOBOBJECT_EXTENDED_LIMIT_INFORMATION
            Public BasicLimitInformation As JOBOBJECT_BASIC_LIMIT_INFORMATION
            Public IoInfo As IO_COUNTERS
            Public ProcessMemoryLimit As UIntPtr
            Public JobMemoryLimit As UIntPtr
            Public PeakProcessMemoryUsed As UIntPtr
            Public PeakJobMemoryUsed As UIntPtr
        End Structure

        <DllImport("kernel32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function CreateJobObject(attributes As IntPtr, name As String) As IntPtr
        End Function

        <DllImport("kernel32.dll")>
        Private Shared Function SetInformationJobObject(job As IntPtr, infoClass As Integer, info As IntPtr, length As UInteger) As Boolean
        End Function

        <DllImport("kernel32.dll")>
        Private Shared Function AssignProcessToJobObject(job As IntPtr, process As IntPtr) As Boolean
        End Function

    End Class

End Namespace
