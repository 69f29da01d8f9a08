Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Controls

''' <summary>
''' A file or folder shown in the project's file tree.
''' </summary>
Public Class FileExplorerItem
    ''' <summary>
    ''' The path exactly as passed to the constructor; ToString shows only its last segment as the
    ''' node's text.
    ''' </summary>
    Public ReadOnly Property FullPath As String
    Public ReadOnly Property IsDirectory As Boolean

    Public Sub New(path As String, isdirectory As Boolean)
        FullPath = path
        Me.IsDirectory = isdirectory
    End Sub

    Public Overrides Function ToString() As String
        Return IO.Path.GetFileName(FullPath)
    End Function
End Class

''' <summary>
''' The folder tree under RootPath: setting RootPath (again) reloads it; a folder's content is read
''' when it is opened. The selected entry is SelectedPath and SelectedItems.
''' </summary>
Public Class UC_FileFolderTreeView
    Inherits UserControl
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The only visual content of the control: the constructor sets it as Content, and Reload and
    ''' AddChildren fill its items.
    ''' </summary>
    Private ReadOnly _Tree As New TreeView
    Private _RootPath As String
    Private _SelectedPath As String
    ''' <summary>
    ''' Holds at most one entry, the selected node and its item, because SetSelection clears it
    ''' before adding.
    ''' </summary>
    Private ReadOnly _SelectedItems As New Dictionary(Of TreeViewItem, FileExplorerItem)

    Public Property RootPath As String
        Get
            Return _RootPath
        End Get
        Set(value As String)
            ' Assigning any value, even the current one, rebuilds the whole tree and clears the
            ' selection.
            _RootPath = value
            Reload()
        End Set
    End Property
    Public ReadOnly Property SelectedPath As String
        Get
            Return _SelectedPath
        End Get
    End Property
    Public ReadOnly Property SelectedItems As Dictionary(Of TreeViewItem, FileExplorerItem)
        Get
            Return _SelectedItems
        End Get
    End Property

    Public Sub New()
        Content = _Tree
        AddHandler _Tree.SelectedItemChanged, AddressOf Tree_SelectedItemChanged
    End Sub

    ''' <summary>
    ''' The tree stays empty when the root is blank or not an existing folder; the selection is
    ''' reset and announced in either case.
    ''' </summary>
    Private Sub Reload()
        _Tree.Items.Clear()
        If Not String.IsNullOrWhiteSpace(_RootPath) AndAlso Directory.Exists(_RootPath) Then
            AddChildren(_Tree.Items, _RootPath)
        End If
        SetSelection(Nothing)
    End Sub

    ''' <summary>
    ''' Lists subfolders first, then files, in the order the Directory methods return them; on an
    ''' exception, nodes added before it stay, so folders can appear without the files.
    ''' </summary>
    Private Sub AddChildren(items As ItemCollection, folder As String)
        Try
            For Each d In Directory.GetDirectories(folder)
                Dim node As New TreeViewItem With {.Header = New FileExplorerItem(d, True)}
                ' A placeholder makes the folder expandable until its content is read.
                node.Items.Add(Nothing)
                AddHandler node.Expanded, AddressOf Folder_Expanded
                items.Add(node)
            Next
            For Each f In Directory.GetFiles(folder)
                items.Add(New TreeViewItem With {.Header = New FileExplorerItem(f, False)})
            Next
        Catch ex As Exception
            ' A folder that cannot be read is shown empty.
        End Try
    End Sub

    Private Sub Folder_Expanded(sender As Object, e As Windows.RoutedEventArgs)
        Dim node As TreeViewItem = DirectCast(sender, TreeViewItem)
        ' A single Nothing item is the placeholder from AddChildren, so a folder is read only on
        ' its first expansion. Expanded bubbles, so opening a child also reaches its already
        ' loaded ancestors, and this check leaves them untouched; a folder read as empty keeps
        ' zero items.
        If node.Items.Count = 1 AndAlso node.Items(0) Is Nothing Then
            node.Items.Clear()
            AddChildren(node.Items, DirectCast(node.Header, FileExplorerItem).FullPath)
        End If
    End Sub

    Private Sub Tree_SelectedItemChanged(sender As Object, e As Windows.RoutedPropertyChangedEventArgs(Of Object))
        ' TryCast yields Nothing when the tree reports no TreeViewItem, for example after Reload
        ' cleared the items, and SetSelection treats that as no selection.
        SetSelection(TryCast(e.NewValue, TreeViewItem))
    End Sub

    ''' <summary>
    ''' Both notifications are raised on every call, even when the same node is selected again.
    ''' </summary>
    Private Sub SetSelection(node As TreeViewItem)
        _SelectedItems.Clear()
        _SelectedPath = Nothing
        If node IsNot Nothing Then
            ' Every node made by AddChildren has a FileExplorerItem as Header, so this cast holds
            ' for nodes of this tree.
            Dim item As FileExplorerItem = DirectCast(node.Header, FileExplorerItem)
            _SelectedItems.Add(node, item)
            _SelectedPath = item.FullPath
        End If
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(SelectedItems)))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(SelectedPath)))
    End Sub
End Class
