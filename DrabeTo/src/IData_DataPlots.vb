''' <summary>
''' Contract for DataPlot storage: get all, add, update and delete.
''' </summary>
Public Interface IData_DataPlots
    Function GetAll() As List(Of DataPlot)
    Function Add(dp As DataPlot) As Boolean
    Function Update(dp As DataPlot) As Boolean
    Function Delete(dp As DataPlot) As Boolean
End Interface
