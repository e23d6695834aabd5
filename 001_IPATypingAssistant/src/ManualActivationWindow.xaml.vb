' Lets the user activate the program with a license file. On load it shows this machine's hardware
' ID. A clickable label opens the activation page. A file picker chooses the license file and
' enables the activate button. Activating passes that file, the hardware ID and a public key
' resource to Activation.CheckActivation. On success it sets the shared activation flags, saves
' completion in settings and may show the main window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.IO
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports Registration

Public Class ManualActivationWindow

    ''' <summary>
    ''' Holds the label's colour captured on mouse enter, so mouse leave can restore it.
    ''' </summary>
    Dim PrevColor As SolidColorBrush
    Dim LicFile As String

    Private Sub ManualActivationWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        TextBoxInstallationCode.Text = My.Application.PCHardwareID
    End Sub

    Private Sub LBLActPage_MouseEnter(sender As Object, e As MouseEventArgs) Handles LBLActPage.MouseEnter
        PrevColor = LBLActPage.Foreground
        LBLActPage.Foreground = New SolidColorBrush(Colors.Fuchsia)
        Cursor = Cursors.Hand
    End Sub

    Private Sub LBLActPage_MouseLeave(sender As Object, e As MouseEventArgs) Handles LBLActPage.MouseLeave
        LBLActPage.Foreground = PrevColor
        Cursor = Cursors.Arrow
    End Sub

    Private Sub LBLActPage_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles LBLActPage.MouseDown
        My.Application.OpenURL(My.Application.ActivationURL)
    End Sub

    Private Sub TextBoxInstallationCode_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles TextBoxInstallationCode.MouseDown
        ' Selecting everything on click makes the installation code easy to copy in full.
        TextBoxInstallationCode.SelectAll()
    End Sub

    Private Sub button_Click(sender As Object, e As RoutedEventArgs) Handles button.Click
        Dim dialog As New OpenFileDialog

        dialog.Title = "Open File Dialog"
        dialog.InitialDirectory = "C:\"
        dialog.Filter = "All files (*.*)|*.*|All files (*.*)|*.*"
        dialog.FilterIndex = 2
        dialog.Multiselect = False
        dialog.RestoreDirectory = True

        Dim moo As Nullable(Of Boolean) = dialog.ShowDialog()

        ' A cancelled dialog leaves FileName empty, so the activate button stays disabled and
        ' LicFile keeps its previous value.
        If dialog.FileName <> "" Then
            BTNActivate.IsEnabled = True
            LicFile = dialog.FileName
        End If
    End Sub

    Private Sub BTNActivate_Click(sender As Object, e As RoutedEventArgs) Handles BTNActivate.Click
        Dim manualonly As Boolean = False

        ' A False result is reported to the user as a hardware ID mismatch.
        If Activation.CheckActivation(My.Application.Info.ProductName, LicFile, My.Application.PCHardwareID, True, My.Resources._public) = True Then
            Activation.AppCanRun = True
            Activation.AppActivated = True
            ' The flags above live in memory, while this setting is saved so completion persists
            ' across restarts.
            My.Settings.ActivationCompleted = True
            My.Settings.Save()
            MsgBox("Your program is now activated and fully functional.", MsgBoxStyle.Information, My.Application.MSGBoxTitle)

            If My.Settings.DisplayVisual = True Then
                My.Application.MainWin.Show()
            End If

            Me.Close()
        Else
            MsgBox("Activation Error. Please contact Ralsato for further assistance", MsgBoxStyle.Exclamation, "Activation Error: Hardware ID Mismatch")
        End If
    End Sub

End Class
