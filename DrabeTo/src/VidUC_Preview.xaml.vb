Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' The picture of the camera in DataContext (a Camera_ViewModel): the camera draws its preview
''' into the hosted panel, again whenever the panel's size or the camera's preview changes.
''' </summary>
Public Class VidUC_Preview

    Private _camera As Camera_ViewModel

    Private Sub Preview_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        If _camera IsNot Nothing Then RemoveHandler _camera.PropertyChanged, AddressOf Camera_PropertyChanged
        _camera = TryCast(DataContext, Camera_ViewModel)
        If _camera IsNot Nothing Then AddHandler _camera.PropertyChanged, AddressOf Camera_PropertyChanged
        Redraw()
    End Sub

    Private Sub Camera_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = NameOf(Camera_ViewModel.StreamPreview) Then Redraw()
    End Sub

    Private Sub PreviewPanel_SizeChanged(sender As Object, e As EventArgs) Handles PreviewPanel.SizeChanged
        Redraw()
    End Sub

    Private Sub Redraw()
        If _camera Is Nothing OrElse _camera.Camera Is Nothing OrElse Not _camera.StreamPreview Then Exit Sub
        _camera.Camera.RedrawPreview(PreviewPanel.Handle, PreviewPanel.ClientRectangle)
    End Sub

End Class
