''' <summary>
''' A window that closes itself when its Close button is clicked.
''' </summary>
Public Class QuickHelpWindow

    Private Sub ButtonClose_Click(sender As Object, e As RoutedEventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

End Class
