' Activates the product by serial key, sending the trimmed key, product name and hardware ID to an
' online responder. A reply with a valid header is decrypted against the bundled public key, and
' only then are the activation flags and saved setting set. The window also shows the remaining
' evaluation days and links to purchase and manual activation. On closing, it shuts the
' application down if the app is neither activated nor allowed to run.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Microsoft.Win32

Public Class RegistrationWindow
    ''' <summary>
    ''' Holds the label's foreground from mouse enter so that mouse leave can restore it.
    ''' </summary>
    Dim PrevColor As SolidColorBrush
    Private Sub BTNActivate_Click(sender As Object, e As RoutedEventArgs) Handles BTNActivate.Click
        ' Only spaces are trimmed from both ends of the serial; tabs and other whitespace stay in.
        Activation(TextBoxSerial.Text.Trim(New Char() {" "c}), My.Application.Info.ProductName, My.Application.PCHardwareID) 'Replace Process.
    End Sub
    Sub Activation(ByVal SerialKey As String, ByVal Program As String, ByVal InstallationCode As String)
        Dim Message As String = ""
        Dim AuthenticationURL As String = "http://licensing.example/Registration/phpseclib/responder.php"
        Dim IsHeader As Boolean
        Try
            Registration.Activation.SubmitActivationRequest(SerialKey, My.Application.Info.ProductName, InstallationCode, AuthenticationURL, False, Message)
            ' CheckHeader decides from the reply whether it is an activation message; a reply
            ' without a header is shown to the user as it stands.
            Registration.Activation.CheckHeader(Message, IsHeader)
            If IsHeader Then
                Dim Verified As Boolean = False
                ' Only a True result from checking the reply against the program name,
                ' installation code and public key activates; anything else is reported as a
                ' hardware mismatch.
                If Registration.Activation.DecryptMessage(Message, Program, True, InstallationCode, My.Resources._public) = True Then
                    ' AUTHENTICATION START
                    Registration.Activation.AppCanRun = True
                    ' AppActivated is set before Me.Close, so the Closing handler skips its
                    ' evaluation warning and shutdown.
                    Registration.Activation.AppActivated = True

                    My.Settings.ActivationCompleted = True
                    My.Settings.Save()
                    MsgBox("Your program is now activated and fully functional.", MsgBoxStyle.Information, My.Application.MSGBoxTitle)
                    My.Application.MainWin.Show()
                    Me.Close()
                Else
                    MsgBox("Activation Error. Please contact Brightpath Software for further assistance", MsgBoxStyle.Exclamation, "Activation Error: Hardware ID Mismatch")
                End If
            Else
                MsgBox(Message)
            End If
        Catch ex As Exception
            ' Any exception from the request or decryption is shown in full, and the window stays
            ' open for another try.
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Activation Error")
        End Try
    End Sub
    Private Sub RegistrationWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Runs on every close, including after manual activation; an unactivated app warns, then
        ' quits only if AppCanRun is False.
        If Registration.Activation.AppActivated = False Then
            MsgBox("Your evaluation period will expire soon. Please activate if you would like to continue using this application.", MsgBoxStyle.Information, My.Application.MSGBoxTitle)
            If Registration.Activation.AppCanRun = False Then
                My.Application.Shutdown()
            End If
        End If
    End Sub
    Private Sub RegistrationWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Example: with DaysBeforeRegNeeded = 30 and DaysRun = 28, 28 < 31, so the label reads "3
        ' day(s)"; from DaysRun = 31 on, the period is shown as ended.
        If Registration.SystemRegistry.DaysRun < Registration.SystemRegistry.DaysBeforeRegNeeded + 1 Then
            Label3.Content = (Registration.SystemRegistry.DaysBeforeRegNeeded + 1 - Registration.SystemRegistry.DaysRun) & " day(s) before activation is required"
        Else
            Label3.Content = "Evaluation period has ended"
            Label3.Height = 50.0
        End If
    End Sub
    Sub Encrypt(ByVal Input As String, ByRef Ouput As String)
        Dim s As String
        Dim Code As String
        s = Input
        For i = 0 To s.Length - 1
            Dim C As Char = s.Chars(i)
            Select Case C
                Case "1"
                    Code = "o6"
                Case "2"
                    Code = "w"
                Case "3"
                    Code = "t7"
                Case "4"
                    Code = "f"
                Case "5"
                    Code = "i4"
                Case "6"
                    Code = "x"
                Case "7"
                    Code = "s8"
                Case "8"
                    Code = "e"
                Case "9"
                    Code = "n5"
                Case "0"
                    Code = "z"
            End Select
            Ouput = Ouput & Code
        Next

    End Sub

    Private Sub TextBoxSerial_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxSerial.TextChanged
        ' Activate is enabled only while the box holds at least two characters, spaces included.
        If Len(TextBoxSerial.Text) > 1 And Len(TextBoxSerial.Text) > 1 Then BTNActivate.IsEnabled = True Else BTNActivate.IsEnabled = False
    End Sub


    Private Sub ButtonBuy_Click(sender As Object, e As RoutedEventArgs) Handles ButtonBuy.Click
        My.Application.OpenURL(My.Application.ActivationURL)

    End Sub

    Private Sub labelmanualact_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles labelmanualact.MouseEnter
        PrevColor = labelmanualact.Foreground
        labelmanualact.Foreground = New SolidColorBrush(Colors.Fuchsia)
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub labelmanualact_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles labelmanualact.MouseLeave
        labelmanualact.Foreground = PrevColor
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' The manual dialog is modal, so this window closes only after it returns, and that close runs
    ''' the Closing check with whatever state the dialog left.
    ''' </summary>
    Private Sub labelmanualact_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles labelmanualact.MouseDown
        Dim ManualWindow As New ManualActivationWindow()
        Me.Hide()
        ManualWindow.ShowDialog()

        Me.Close()
    End Sub

End Class
