Imports System
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Media.Animation

Partial Public Class SplashWindow
    Friend WithEvents TimerSleep As New DispatcherTimer
    ''' <summary>
    ''' Counts timer ticks; the second one-second tick ends the splash.
    ''' </summary>
    Dim Counter As Integer = 0
    Private Sub SplashWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Copyrightlabel.Content = My.Application.Info.Copyright
        VersionLabel.Content = "Version " & My.Application.Info.Version.ToString()
        If My.Application.HideSplash = False Then

            Me.TimerSleep.Interval = TimeSpan.FromMilliseconds(1000)
            Me.TimerSleep.IsEnabled = True
        Else

            Me.Hide()
            My.Application.ShowMainWin()

            Me.Close()
        End If
    End Sub

    Public Sub TimerSleep_Tick() Handles TimerSleep.Tick

        Counter += 1
        If Counter = 2 Then
            EndSplash()
            My.Application.ShowMainWin()
        End If
    End Sub
    Public Sub EndSplash()
        Dim trans As New DoubleAnimation

        AddHandler trans.Completed, AddressOf CloseWin
        trans.From = 1
        trans.To = 0
        trans.Duration = New Duration(TimeSpan.FromSeconds(0.25))
        Me.BeginAnimation(OpacityProperty, trans)
        TimerSleep.IsEnabled = False
    End Sub
    Public Sub CloseWin()
        Me.Close()
    End Sub

End Class
