''' <summary>
''' Shows the key table: each key with the symbols that Shift+key cycles through.
''' </summary>
Public Class CharChartWindow

    Private Sub CharChartWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        DataGridChart.ItemsSource = My.Application.PhonemeDataSet.Tables(0).DefaultView
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As RoutedEventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

End Class
