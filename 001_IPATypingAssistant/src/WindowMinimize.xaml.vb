' Closes the minimize notice and, when the box is ticked, saves a setting that turns this dialog
' off.
Imports System.Windows

Public Class MinimizeNoticeWindow

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        If CheckBox1.IsChecked = True Then
            My.Settings.MinimizeDialog = False
            My.Settings.Save()
        End If

        Me.Close()
    End Sub
End Class
