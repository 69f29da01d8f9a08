''' <summary>
''' IsEmpty is a plain field, not computed from the values; in a default instance it stays False
''' until set explicitly.
''' </summary>
Structure GasAnalyzer_Data
#Region "Data"
    Friend [Date] As DateTime
    ''' <summary>
    ''' Each ValueN pairs with the UnitN of the same index.
    ''' </summary>
    Friend Value1 As Double
    Friend Unit1 As String
    Friend Value2 As Double
    Friend Unit2 As String
    Friend Value3 As Double
    Friend Unit3 As String
    Friend Value4 As Double
    Friend Unit4 As String

    ''' <summary> in bits </summary>
    Friend Alarms As UShort
    ''' <summary> in bits </summary>
    Friend MutedAlarms As UShort
    ''' <summary> in bits </summary>
    Friend Statuses As UShort
#End Region

#Region "General Data"
    ''' <summary>
    ''' Free of data?
    ''' </summary>
    ''' <remarks>
    ''' If all Data = 0 Then IsEmpty = True
    ''' </remarks>
    Public IsEmpty As Boolean
    ''' <summary>
    ''' 0-> don't send -> accepts only static (SatSystems)
    ''' 1-> Mode A
    ''' 2-> Mode B
    ''' .
    ''' .
    ''' .
    ''' </summary>
    Public Address As Integer
    Public Status As String
#End Region
End Structure
