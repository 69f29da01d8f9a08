''' <summary>
''' Defines methods to be implemented by all pages
''' </summary>
Public Interface IPage
    ReadOnly Property PageInfo As String

    Sub UpdatePage()
    ''' <param name="keepalive">True for IPage to disconnect temporarily (won't remove it from memory) or False for IPage to unload itself from the memory</param>
    Sub ClosePage(Optional keepalive As Boolean = False)
End Interface

''' <summary>
''' Defines methode to be implemented by all ISubPages
''' </summary>
Public Interface ISubPage
    Sub UpdatePage()
    Sub ClosePage()
    ''' <param name="keepalive">True for IPage to disconnect temporarily (won't remove it from memory) or False for IPage to unload itself from the memory</param>
    Sub CloseSubPage(Optional keepalive As Boolean = False)
End Interface
