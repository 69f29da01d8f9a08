Imports System.IO
Imports System.Threading
Imports System.Windows.Threading

' The test classes of the assemblies that run the sensor service share its module state
' (SM_* lists, DS.*), the program's data (A.AppState) and the threads' default culture: they run one
' after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The sensor service as the program runs it: SM_Initialize on a thread of its own, whose
''' dispatcher then pumps the one-second timer (reads and hub sweeps). Unlicensed, as always in
''' the tests.
''' </summary>
Public Module SensorService
    Public ReadOnly SaveFile As String = Path.Combine(Path.GetTempPath(), "sensors-" & Guid.NewGuid.ToString("N"), "Sensors.xml")
    Private ReadOnly startlock As New Object
    Private started As Boolean = False

    Public Sub Start()
        SyncLock startlock
            If started Then Exit Sub
            ' Hub transfers block a pool thread each while they wait for the devices.
            ThreadPool.SetMinThreads(64, 64)
            Dim ready As New ManualResetEventSlim
            Dim t As New Thread(Sub()
                                    SM_Initialize(Nothing, SaveFile)
                                    ready.Set()
                                    Dispatcher.Run()
                                End Sub) With {.IsBackground = True}
            t.Start()
            ready.Wait()
            started = True
        End SyncLock
    End Sub

    Public Async Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Task(Of Boolean)
        Dim limit = Now.AddSeconds(seconds)
        While Now < limit
            If condition() Then Return True
            Await Task.Delay(100)
        End While
        Return condition()
    End Function
End Module
