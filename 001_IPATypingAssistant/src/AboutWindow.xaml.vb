' Builds an About dialog whose title and labels are filled from the application's assembly info
' when it loads. Two images, a label and a logo text block act as links: hovering shows a hand
' cursor, leaving restores the arrow, and a click passes My.Application.WebSite to
' My.Application.OpenURL. The label and the logo also turn crimson while hovered. Each saves its
' previous brush in one shared field that its leave handler puts back, so every leave relies on
' its own enter having run first.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Public Class AboutDialog

    ''' <summary>
    ''' Holds the foreground brush saved by the latest MouseEnter on Label4 or TXTBlkLogo; both
    ''' controls share it, so it only matches whichever one was entered most recently.
    ''' </summary>
    Dim ColorOrig As SolidColorBrush

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        ' Hide keeps the window instance alive instead of closing it, so the same dialog object
        ' can be shown again.
        Hide()
    End Sub

    Private Sub AboutDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Title = "About " & My.Application.Info.ProductName
        Label1.Content = My.Application.Info.ProductName
        Label2.Content = My.Application.Info.Version.ToString
        Label3.Content = My.Application.Info.Copyright
    End Sub


    Private Sub Image2_ImageFailed(sender As Object, e As ExceptionRoutedEventArgs) Handles Image2.ImageFailed

    End Sub

    Private Sub Image2_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles Image2.MouseEnter
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub Image2_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles Image2.MouseLeave
        Me.Cursor = Cursors.Arrow

    End Sub

    Private Sub Image2_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Image2.MouseLeftButtonDown
        My.Application.OpenURL(My.Application.WebSite)
    End Sub

    Private Sub Image3_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles Image3.MouseEnter
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub Image3_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles Image3.MouseLeave
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub Image3_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Image3.MouseLeftButtonDown
        My.Application.OpenURL(My.Application.WebSite)
    End Sub

    Private Sub Label4_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles Label4.MouseEnter
        Me.Cursor = Cursors.Hand
        ' sender is typed Object, so reading Foreground is late-bound; here sender is Label4
        ' itself.
        ColorOrig = sender.Foreground
        Label4.Foreground = New SolidColorBrush(Colors.Crimson)
    End Sub

    Private Sub Label4_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles Label4.MouseLeave
        Me.Cursor = Cursors.Arrow
        Label4.Foreground = ColorOrig
    End Sub

    Private Sub Label4_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Label4.MouseLeftButtonDown
        My.Application.OpenURL(My.Application.WebSite)
    End Sub

    Private Sub TXTBlkLogo_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles TXTBlkLogo.MouseDown
        My.Application.OpenURL(My.Application.WebSite)

    End Sub

    Private Sub TXTBlkLogo_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles TXTBlkLogo.MouseEnter
        Me.Cursor = Cursors.Hand
        ColorOrig = sender.Foreground
        TXTBlkLogo.Foreground = New SolidColorBrush(Colors.Crimson)
    End Sub

    Private Sub TXTBlkLogo_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles TXTBlkLogo.MouseLeave
        Me.Cursor = Cursors.Arrow
        ' Restores through sender, which is TXTBlkLogo, the same control the enter handler
        ' recolored.
        sender.Foreground = ColorOrig
    End Sub
End Class
