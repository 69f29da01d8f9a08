Structure ThicknessGauge_Data
#Region "Data"
    Public [Date] As DateTime
    ''' <summary>
    ''' Serial is an Integer here while ISensorBase.Serial is a String, so it must be converted
    ''' between them.
    ''' </summary>
    Public Serial As Integer
    Public Value As Double
#End Region

#Region "General Data"
    ''' <summary>
    ''' Free of data?
    ''' </summary>
    ''' <remarks>
    ''' If all Data = 0 Then isempty = true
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
