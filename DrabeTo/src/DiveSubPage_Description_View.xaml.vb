' Click handlers switch the location and client sections between basic and advanced views; each
' show/hide pair sets the same four elements to opposite states, so after any click one view and
' one toggle button of that section are visible.
Imports System.Windows

Partial Public Class DiveSubPage_Description_View

	Public Sub Btn_ShowLocAdvanced_Click(sender As Object, e As Windows.RoutedEventArgs)

		' Collapsed rather than Hidden, so the hidden button and panel give up their layout space.
		Btn_ShowLocAdvanced.Visibility = Visibility.Collapsed
		Btn_HideLocAdvanced.Visibility = Visibility.Visible
		LocBasic.Visibility = Visibility.Collapsed
		LocAdvanced.Visibility = Visibility.Visible

	End Sub

	Public Sub Btn_HideLocAdvanced_Click(sender As Object, e As Windows.RoutedEventArgs)

		Btn_ShowLocAdvanced.Visibility = Visibility.Visible
		Btn_HideLocAdvanced.Visibility = Visibility.Collapsed
		LocBasic.Visibility = Visibility.Visible
		LocAdvanced.Visibility = Visibility.Collapsed

	End Sub

	''' <summary>
	''' Same swap for the client section, independent of location.
	''' </summary>
	Public Sub Btn_ShowClientAdvanced_Click(sender As Object, e As Windows.RoutedEventArgs)

		Btn_ShowClientAdvanced.Visibility = Visibility.Collapsed
		Btn_HideClientAdvanced.Visibility = Visibility.Visible
		ClientBasic.Visibility = Visibility.Collapsed
		ClientAdvanced.Visibility = Visibility.Visible

	End Sub

	Public Sub Btn_HideClientAdvanced_Click(sender As Object, e As Windows.RoutedEventArgs)

		Btn_ShowClientAdvanced.Visibility = Visibility.Visible
		Btn_HideClientAdvanced.Visibility = Visibility.Collapsed
		ClientBasic.Visibility = Visibility.Visible
		ClientAdvanced.Visibility = Visibility.Collapsed

	End Sub
End Class
