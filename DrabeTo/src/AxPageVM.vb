''' <summary>
''' Base for pages held by an AxMenuVM. A page whose parent menu is Nothing can never be selected,
''' and opening it does nothing.
''' </summary>
Public MustInherit Class AxPageVM 
    Inherits ObservableObject
    Implements IPage


    Protected parentmenu As AxMenuVM

#Region " VIEWMODEL PROPERTIES "

    Public MustOverride ReadOnly Property PageName As String

    Protected Overridable Property _openpage As ConditionalCommand

    ''' <summary>
    ''' Is the page currently seen on the screen? 
    ''' </summary>
    Public ReadOnly Property PageIsSelected As Boolean
        Get
            If Not parentmenu Is Nothing Then
                If parentmenu.CurrentPage Is Me Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A page can be locked (for example the video ExternalPlayer could be in use by an Atomos data transfer)
    ''' </summary>
    Public Overridable ReadOnly Property PageIsLocked As Boolean = False

    ''' <summary>
    ''' The PageInfo is used in the header or webpages includes to display information on the page
    ''' </summary>
    Public Overridable ReadOnly Property PageInfo As String Implements IPage.PageInfo
        Get
            Return String.Empty
        End Get
    End Property

#End Region

#Region " COMMANDS "
    Public ReadOnly Property OpenPageCommand As System.Windows.Input.ICommand
        Get
            Return _openpage
        End Get
    End Property


#End Region


    Public Sub New(menu As AxMenuVM)
        ' The open command is always enabled. Running it only makes this page the parent menu's
        ' current page.
        _openpage = New ConditionalCommand(Sub(arg) OpenPage_Action(),
                                           Function() True)
        parentmenu = menu
    End Sub

    Private Sub OpenPage_Action()
        If Not parentmenu Is Nothing Then
            ' The assignment is skipped when this page is already current, so CurrentPage is not
            ' set again to the same page.
            If Not parentmenu.CurrentPage Is Me Then
                parentmenu.CurrentPage = Me
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empty by default. Subclasses override it to rebuild their content.
    ''' </summary>
    Friend Overridable Sub UpdatePage() Implements IPage.UpdatePage

    End Sub

    ''' <summary>
    ''' Empty by default. Subclasses override it to apply their edits when the page closes.
    ''' </summary>
    Friend Overridable Sub ClosePage(Optional keepalive As Boolean = False) Implements IPage.ClosePage

    End Sub

End Class
