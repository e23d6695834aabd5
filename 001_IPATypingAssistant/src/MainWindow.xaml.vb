' Shows a typed character and up to five alternative characters in a row of labels, lets the user
' pick an alternative by clicking it, and keeps an enabled or disabled state shown by the tray
' icon, the power image and both menus. Enabling starts a one-second timer that calls
' ActiveWindow.ActiveWindowCheck; disabling stops it, clears the labels, and both save AppEnabled.
' On load, Main installs the keyboard hook and tray menu and forces the disabled state; then
' SetInitialVisibility shows or hides the window and sizes it, and only after that are moves
' saved. Showing and hiding fade the window's opacity before calling Show or Hide, and a window
' hook sends system minimize commands and messages from a second instance to HideApp and ShowApp.
' A separate SliderWindow is built on every open, grown to 760 by 640, and kept under or above
' this window by SliderSetPos.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Effects 'For drop shadow
Imports System.ComponentModel
Imports System.Windows.Interop
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Runtime.InteropServices
Imports System.Windows.Media
Imports Registration

Partial Public Class MainWindow

    'For Tray Icon
    Friend WithEvents notifyicon1 As New System.Windows.Forms.NotifyIcon
    ''' <summary>
    ''' Tray menu items. The Index values set in LoadContextMenu do not decide their order; the
    ''' order of the Add calls does: enable, show, separator, exit.
    ''' </summary>
    Private MenuItemExitProg As New System.Windows.Forms.MenuItem
    Private MenuItemShowProg As New System.Windows.Forms.MenuItem
    Private MenuItemEnableProg As New System.Windows.Forms.MenuItem
    Private CM2 As New System.Windows.Forms.ContextMenu

    ''' <summary>
    ''' WndProc compares wParam of WM_SYSCOMMAND against SC_MINIMIZE after masking off its low four
    ''' bits.
    ''' </summary>
    Const WM_SYSCOMMAND As Integer = &H112
    Const SC_MINIMIZE As Integer = &HF020
    Const SC_RESTORE As Integer = &HF120

    ''' <summary>
    ''' Streams for the tray icons. They are read once, on the first SetNotifyIcon call while Icon1
    ''' is still Nothing.
    ''' </summary>
    Dim iconStream As IO.Stream
    Dim iconStream1 As IO.Stream

    Dim Icon1 As System.Drawing.Icon
    Dim Icon2 As System.Drawing.Icon
    Dim TimeElapsed As Integer = 0
    Friend WithEvents TimerSleep As New DispatcherTimer
    ''' <summary>
    ''' RectLeave resets every label to this size. SmallSize, MediumSize and LargeSize overwrite it
    ''' with 20, 28 or 32, so 18 only holds until changesize runs.
    ''' </summary>
    Dim MainFontSize As Integer = 18 'The main font size
    ''' <summary>
    ''' Started only by EnableTimer and stopped by DisableApp, so the check runs only while the app
    ''' is enabled.
    ''' </summary>
    Friend WithEvents Timer_ActiveWindowCheck As DispatcherTimer = New DispatcherTimer 'Timer that ticks every second, looking for active window
    ''' <summary>
    ''' Stays True until the end of SetInitialVisibility. Moving the window to its saved position at
    ''' startup is therefore not written back to the settings and does not move the slider.
    ''' </summary>
    Dim ProhibitMove As Boolean = True
    ''' <summary>
    ''' Slider position computed and applied by SliderSetPos.
    ''' </summary>
    Dim xpos As Integer
    Dim ypos As Integer

    ''' <summary>
    ''' SetLabels has parameters with these same names, which hide these shared fields inside it, so
    ''' nothing in this class writes them.
    ''' </summary>
    Public Shared Char1 As String
    Public Shared Char2 As String
    Public Shared Char3 As String
    Public Shared Char4 As String
    Public Shared Char5 As String

    ''' <summary>
    ''' SliderOpen replaces this with a new SliderWindow on every open. Closing, SliderSetPos and
    ''' the dialog handlers act on whichever instance is current.
    ''' </summary>
    Dim Slider As New SliderWindow
    ''' <summary>
    ''' SliderOpen sets this True as soon as the grow animation starts. On closing it is cleared
    ''' only when SliderClose runs, after the 0.15 s content fade has finished.
    ''' </summary>
    Dim SliderIsOpen As Boolean = False

    ''' <summary>
    ''' Set only by MenuItemClose and MenuItemExitApp_Click. MainWindow_Closing checks it before
    ''' showing the trial notice.
    ''' </summary>
    Dim ProgramManuallyClosed As Boolean = False 'Used to determine if the user deliberately closed the program

    ''' <summary>
    ''' Order matters: Main must run first so the hook, menus and disabled state exist before
    ''' visibility and size are applied.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        Main()

        'Minimize to tray on show or hide based on startarg
        If My.Application.HideSplash = True Then
            ' HideSplash means start hidden in the tray. DisplayVisual is the only input
            ' SetInitialVisibility reads to choose Visible or Hidden.
            My.Settings.DisplayVisual = False
        Else
            My.Settings.DisplayVisual = True
        End If

        SetInitialVisibility()
        ' Cleared here, after the first layout and visibility pass has finished.
        My.Application.StartupTF = False

    End Sub

    ''' <summary>
    ''' Runs once from Loaded. LoadContextMenu also starts the keyboard hook. DisableApp then forces
    ''' the disabled state at every start, whatever AppEnabled was saved, saves it, and makes the
    ''' tray icon visible through SetNotifyIcon.
    ''' </summary>
    Sub Main()

        LoadContextMenu()
        DisableContextMenu()
        DisableApp()
        UpdateApp()

        ' These only set the first placement; SetInitialVisibility later overrides Left and Top
        ' from the settings when the window is shown.
        WindowState = WindowState.Normal
        WindowStartupLocation = WindowStartupLocation.CenterScreen

        My.Application.FirstRun()

    End Sub
    ''' <summary>
    ''' The window handle exists at this point, so the message hook can be attached to its
    ''' HwndSource.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(ByVal e As EventArgs)
        'Detect incoming messages (from subsequent instances)
        Dim source As HwndSource = TryCast(PresentationSource.FromVisual(Me), HwndSource)
        source.AddHook(New HwndSourceHook(AddressOf WndProc))
    End Sub
    ''' <summary>
    ''' Returns zero for every message. It sets handled only for a minimize command, so all other
    ''' messages keep their default processing.
    ''' </summary>
    Private Function WndProc(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef handled As Boolean) As IntPtr
        ' A second instance only brings this window back if it is hidden; a visible window is left
        ' as it is.
        If msg = ActiveWindow.WM_SHOWFIRSTINSTANCE Then

            ' Respond to the message when a second instance is opened
            If Me.Visibility = Windows.Visibility.Hidden Then

                ShowApp()

            End If
        Else
            If msg = WM_SYSCOMMAND Then
                Dim command As Integer

                ' The system uses the low four bits of wParam, so the command is masked before
                ' comparing, e.g. &HF022 And &HFFF0 gives &HF020, SC_MINIMIZE.
                command = wParam.ToInt32() And &HFFF0
                If command = SC_MINIMIZE Then
                    ' Marking the message handled stops the normal minimize to the taskbar;
                    ' HideApp fades the window and hides it instead.
                    handled = True

                    HideApp()
                End If
            End If
        End If
        Return IntPtr.Zero
    End Function

    Sub LoadContextMenu()
        ' The keyboard hook is started here, so it is running before DisableApp and the rest of
        ' Main.
        KeyBoardHookClass.StartHook()
        MenuItemExitProg.Index = 0
        MenuItemExitProg.Text = "E&xit"
        MenuItemShowProg.Index = 1
        ' In WinForms menu text a single & marks the access key, as in E&xit, and && shows a
        ' literal ampersand.
        MenuItemShowProg.Text = "Show && Center"
        MenuItemEnableProg.Index = 2
        MenuItemEnableProg.Text = "Enable IPA"
        ' The order of these Add calls is the order the tray menu shows.
        CM2.MenuItems.Add(MenuItemEnableProg)
        CM2.MenuItems.Add(MenuItemShowProg)
        CM2.MenuItems.Add("-")
        CM2.MenuItems.Add(MenuItemExitProg)

        AddHandler MenuItemExitProg.Click, AddressOf MenuItemClose
        AddHandler MenuItemShowProg.Click, AddressOf ShowandCenterApp
        AddHandler MenuItemEnableProg.Click, AddressOf EnableDisableApp
        notifyicon1.ContextMenu = CM2
    End Sub

    ''' <summary>
    ''' Sets the flag before Close so that MainWindow_Closing sees this as a deliberate exit.
    ''' </summary>
    Sub MenuItemClose()
        ProgramManuallyClosed = True
        Me.Close()
    End Sub

    Sub UnHook()
        KeyBoardHookClass.UnHook()
    End Sub

    Sub StartHook()
        KeyBoardHookClass.StartHook()
    End Sub


    ''' <summary>
    ''' Fires every 1000 ms while enabled. It does not touch the labels itself; the check is done in
    ''' ActiveWindow.
    ''' </summary>
    Private Sub Timer_ActiveWindowCheck_Tick() Handles Timer_ActiveWindowCheck.Tick

        ActiveWindow.ActiveWindowCheck()

    End Sub

    ''' <summary>
    ''' Toggles first, then reads the new AppEnabled. For example, if the app was disabled it
    ''' becomes enabled, and the window is shown if ShowApponShortcutKeyEnable is set.
    ''' </summary>
    Sub ShortcutEnableDisableApp()

        EnableDisableApp()

        If My.Settings.ShowApponShortcutKeyEnable And My.Settings.AppEnabled Then
            ShowApp()

        ElseIf My.Settings.HideApponShortcutKeyEnable And Not My.Settings.AppEnabled Then
            HideApp()

        End If

    End Sub

    ''' <summary>
    ''' Flips the state using the saved AppEnabled as the current state, so that setting must stay
    ''' in step with the UI.
    ''' </summary>
    Sub EnableDisableApp()
        If My.Settings.AppEnabled Then
            DisableApp()

        ElseIf Not My.Settings.AppEnabled Then
            EnableApp()

        End If
    End Sub


    ''' <summary>
    ''' AppEnabled is written before SetNotifyIcon, because SetNotifyIcon reads it to pick the icon
    ''' and power image. Both the WPF menu item and the tray menu item are checked here.
    ''' </summary>
    Sub EnableApp()

        ActiveWindow.ActivateApplication()
        My.Settings.AppEnabled = True
        MenuItemEnableApp.IsChecked = True
        MenuItemEnableProg.Checked = True
        My.Settings.AppEnabled = True
        My.Settings.Save()
        SetNotifyIcon()
        EnableTimer()
        My.Application.HookRunning = True

    End Sub
    ''' <summary>
    ''' Clears the labels so no stale characters stay on screen while disabled, and stops the
    ''' active-window timer.
    ''' </summary>
    Sub DisableApp()

        ActiveWindow.ActivateApplication()
        ClearLabels()
        My.Settings.AppEnabled = False
        MenuItemEnableApp.IsChecked = False
        MenuItemEnableProg.Checked = False
        My.Settings.AppEnabled = False
        My.Settings.Save()
        SetNotifyIcon()
        Timer_ActiveWindowCheck.Stop()
        My.Application.HookRunning = False

    End Sub

    ''' <summary>
    ''' Once startup placement is done, every move saves the position and moves the slider along,
    ''' including each step of a drag.
    ''' </summary>
    Private Sub MainWindow_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        If Not ProhibitMove Then
            My.Settings.XPos = Left
            My.Settings.YPos = Top
            My.Settings.Save()
            SliderSetPos()
        End If
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        ' Dropped so the trial message box can appear above this window.
        Topmost = False

        ' The notice appears only when the app is not activated but can still run, and only on a
        ' deliberate exit through a menu.
        If Not Activation.AppActivated And Activation.AppCanRun And ProgramManuallyClosed Then
            MsgBox("Your trial period will soon expire. Please register if you would like to continue using this application.", vbInformation, My.Application.MSGBoxTitle)
        End If

        ' The keyboard hook is removed before the window goes away.
        KeyBoardHookClass.UnHook()

        ' Closes only the current slider instance.
        Slider.Close()

        'Clear the icon from the system tray
        notifyicon1.Dispose()
    End Sub

    ''' <summary>
    ''' A hidden, empty ContextMenu on Grid1 means a right-click there opens nothing.
    ''' Grid1_MouseRightButtonDown also closes Contextmenu1.
    ''' </summary>
    Sub DisableContextMenu()
        'Disable top right context menu
        Dim emptyMenu As New Controls.ContextMenu
        emptyMenu.Visibility = Windows.Visibility.Hidden
        Grid1.ContextMenu = emptyMenu
    End Sub

    Private Sub UpdateApp()

        ' The automatic check runs at startup only when AutoUpdate is set; the menu item runs the
        ' other check on demand.
        If My.Settings.AutoUpdate Then
            Dim Update As New Updater
            Update.CheckForUpdatesNotToolStrip()
        End If

    End Sub

#Region "Manage Labels"

    ''' <summary>
    ''' Interval, enable and start are all set on each call, so enabling again after a disable
    ''' restarts the one-second check.
    ''' </summary>
    Private Sub EnableTimer()

        Timer_ActiveWindowCheck.Interval = TimeSpan.FromMilliseconds(1000)
        Timer_ActiveWindowCheck.IsEnabled = True
        Timer_ActiveWindowCheck.Start()

    End Sub

    ''' <summary>
    ''' Applies the saved position only when the window is shown, then sizes the labels and window
    ''' through changesize before ProhibitMove is cleared. Changes made before that point are not
    ''' saved.
    ''' </summary>
    Sub SetInitialVisibility()

        WindowState = WindowState.Normal

        If My.Settings.DisplayVisual Then
            Visibility = Windows.Visibility.Visible
            Left = My.Settings.XPos
            Top = My.Settings.YPos

        ElseIf Not My.Settings.DisplayVisual Then
            Visibility = Windows.Visibility.Hidden

        End If
        ClearLabels()
        changesize()
        ProhibitMove = False

    End Sub

    Sub SetNotifyIcon()

        ' Tray Icon Settings: both icons are made once and reused on every toggle.
        If Icon1 Is Nothing Then
            iconStream = Application.GetResourceStream(New Uri("/Ico/IPAlogo.ico", UriKind.Relative)).Stream
            iconStream1 = Application.GetResourceStream(New Uri("/Ico/IPAlogo2.ico", UriKind.Relative)).Stream
            Icon1 = New System.Drawing.Icon(iconStream)
            Icon2 = New System.Drawing.Icon(iconStream1)
        End If

        ' Both images are built on every call, and the saved AppEnabled picks the one shown on the
        ' power button Image2.
        Dim PowerOnImage As New BitmapImage(New Uri("/Image/powerbutton.png", UriKind.Relative))
        Dim PowerOffImage As New BitmapImage(New Uri("/Image/powerbuttonoff.png", UriKind.Relative))
        If My.Settings.AppEnabled Then
            notifyicon1.Icon = Icon1
            Image2.Source = PowerOnImage

        ElseIf Not My.Settings.AppEnabled Then
            notifyicon1.Icon = Icon2
            Image2.Source = PowerOffImage

        End If
        ' The tray icon is made visible on every call, so the first DisableApp in Main is what
        ' puts it in the tray.
        notifyicon1.Visible = True

        Image2.Visibility = Windows.Visibility.Visible
        Image2.UpdateLayout()


    End Sub

    ''' <summary>
    ''' Only a left click toggles the window; the right button is left to the tray context menu.
    ''' </summary>
    Private Sub notifyicon1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles notifyicon1.MouseClick
        If e.Button = Forms.MouseButtons.Left Then

            ShowHideMainWindow()

        End If
    End Sub

    ''' <summary>
    ''' The parameters hide the shared Char fields of the same names. The active window is checked
    ''' first. Highlights are reset unless the character came from a click on a label, so a clicked
    ''' label keeps its highlight.
    ''' </summary>
    Sub SetLabels(ByVal InputChar As String, ByVal Char1 As String, ByVal Char2 As String, ByVal Char3 As String, ByVal Char4 As String, ByVal Char5 As String)
        ActiveWindow.ActiveWindowCheck()
        ClearLabels()
        If Not My.Application.IPACharSentViaUserClick Then
            ResetHighlights()
        End If

        ' Label1 holds the input character and Label2 to Label6 the alternatives;
        ' HighlightAppropriateLabel searches only Label2 to Label6.
        Label1.Content = InputChar
        Label2.Content = Char1
        Label3.Content = Char2
        Label4.Content = Char3
        Label5.Content = Char4
        Label6.Content = Char5

        UpdateLabels()
    End Sub

    ''' <summary>
    ''' The first label whose Content equals the character wins. For example, if Label3 and Label5
    ''' both hold it, Label3 is highlighted.
    ''' </summary>
    Sub HighlightAppropriateLabel(ByVal Character As String)
        ResetHighlights()
        Dim LabelToHighlight As Controls.Label
        If Label2.Content = Character Then
            LabelToHighlight = Label2
        ElseIf Label3.Content = Character Then
            LabelToHighlight = Label3
        ElseIf Label4.Content = Character Then
            LabelToHighlight = Label4
        ElseIf Label5.Content = Character Then
            LabelToHighlight = Label5
        ElseIf Label6.Content = Character Then
            LabelToHighlight = Label6
        End If
        LabelEnter(LabelToHighlight)
        UpdateLabels()
    End Sub
    Sub ResetHighlights()
        RectLeave()
    End Sub


    ''' <summary>
    ''' Forces a layout pass on each label so new content and styles are measured at once.
    ''' </summary>
    Sub UpdateLabels()

        Label1.UpdateLayout()
        Label2.UpdateLayout()
        Label3.UpdateLayout()
        Label4.UpdateLayout()
        Label5.UpdateLayout()
        Label6.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Empty strings are what LabelEnter and the click handlers test for to skip a label.
    ''' </summary>
    Sub ClearLabels()
        Label1.Content = ""
        Label2.Content = ""
        Label3.Content = ""
        Label4.Content = ""
        Label5.Content = ""
        Label6.Content = ""
    End Sub
#End Region

#Region "Animation"

    ''' <summary>
    ''' Labels with empty content are skipped. RectLeave clears any earlier highlight first, so only
    ''' one label is highlighted at a time. The first rectangle in Grid2 that shares the label's
    ''' column is styled, and IPARect is excluded.
    ''' </summary>
    Sub LabelEnter(ByVal LBLName As Label)
        If Not LBLName.Content = "" Then
            Dim LabelContent As String = LBLName.Content
            RectLeave()

            For Each shape In Grid2.Children
                If TypeOf shape Is Shapes.Rectangle Then
                    Dim Rect = DirectCast(shape, Shapes.Rectangle)
                    If Grid.GetColumn(Rect) = Grid.GetColumn(LBLName) And Not Rect Is IPARect Then
                        Rect.Fill = New SolidColorBrush(Colors.WhiteSmoke)
                        Rect.Stroke = New SolidColorBrush(Colors.DarkGray)
                        Rect.StrokeThickness = 0.25
                        Dim shadow As DropShadowEffect = New DropShadowEffect()
                        shadow.Opacity = 0.5
                        shadow.BlurRadius = 3
                        shadow.ShadowDepth = 0.5
                        Rect.Effect = shadow
                        LBLName.Foreground = New SolidColorBrush(Colors.Blue)
                        LBLName.FontWeight = FontWeights.Bold
                        ' The negative top margin lifts the highlighted label by 5 pixels.
                        LBLName.Margin = New Thickness(0, -5, 0, 5)
                        LBLName.Content = LabelContent

                        Me.Cursor = System.Windows.Input.Cursors.Hand
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resets every rectangle in Grid2 except IPARect, and every label in Grid2, to the plain look,
    ''' including the font size from the current MainFontSize.
    ''' </summary>
    Sub RectLeave()
        For Each shape In Grid2.Children
            If TypeOf shape Is Shapes.Rectangle Then
                Dim Rect = DirectCast(shape, Shapes.Rectangle)
                If Not Rect Is IPARect Then
                    Rect.Fill = New SolidColorBrush(Colors.Transparent)
                    Rect.StrokeThickness = 0
                    Rect.Effect = Nothing
                End If
            End If
            If TypeOf shape Is Label Then
                Dim Label = DirectCast(shape, Label)
                Label.Foreground = New SolidColorBrush(Colors.Black)
                Label.FontWeight = FontWeights.Normal
                Label.FontSize = MainFontSize
                Label.Margin = New Thickness(0, 0, 0, 0)
            End If
        Next
        Me.Cursor = System.Windows.Input.Cursors.Arrow
    End Sub


#End Region

#Region "Label Click Events"

    ''' <summary>
    ''' Hovering an alternative label highlights it through LabelEnter; Label1 has no hover handler.
    ''' </summary>
    Private Sub Label2_MouseEnter(sender As Object, e As EventArgs) Handles Label2.MouseEnter
        LabelEnter(Label2)
    End Sub

    Private Sub Label3_MouseEnter(sender As Object, e As System.EventArgs) Handles Label3.MouseEnter
        LabelEnter(Label3)
    End Sub

    Private Sub Label4_MouseEnter(sender As Object, e As System.EventArgs) Handles Label4.MouseEnter
        LabelEnter(Label4)
    End Sub

    Private Sub Label5_MouseEnter(sender As Object, e As System.EventArgs) Handles Label5.MouseEnter
        LabelEnter(Label5)
    End Sub

    Private Sub Label6_MouseEnter(sender As Object, e As System.EventArgs) Handles Label6.MouseEnter
        LabelEnter(Label6)
    End Sub

    ''' <summary>
    ''' Leaving any alternative label clears all highlights at once.
    ''' </summary>
    Private Sub Label2_MouseLeave(sender As Object, e As System.EventArgs) Handles Label2.MouseLeave
        RectLeave()
    End Sub

    Private Sub Label3_MouseLeave(sender As Object, e As System.EventArgs) Handles Label3.MouseLeave
        RectLeave()
    End Sub

    Private Sub Label4_MouseLeave(sender As Object, e As System.EventArgs) Handles Label4.MouseLeave
        RectLeave()
    End Sub

    Private Sub Label5_MouseLeave(sender As Object, e As System.EventArgs) Handles Label5.MouseLeave
        RectLeave()
    End Sub

    Private Sub Label6_MouseLeave(sender As Object, e As System.EventArgs) Handles Label6.MouseLeave
        RectLeave()
    End Sub

    ''' <summary>
    ''' A left button press on a non-empty label passes its character to ChangeCharacterMouseClick;
    ''' an empty label does nothing.
    ''' </summary>
    Private Sub Label2_Click(sender As Object, e As System.EventArgs) Handles Label2.MouseLeftButtonDown
        If Not Label2.Content = "" Then
            My.Application.ChangeCharacterMouseClick(Label2.Content)
        End If
    End Sub

    Private Sub Label3_Click(sender As System.Object, e As System.EventArgs) Handles Label3.MouseLeftButtonDown
        If Not Label3.Content = "" Then
            My.Application.ChangeCharacterMouseClick(Label3.Content)
        End If
    End Sub

    Private Sub Label4_Click(sender As Object, e As System.EventArgs) Handles Label4.MouseLeftButtonDown
        If Not Label4.Content = "" Then
            My.Application.ChangeCharacterMouseClick(Label4.Content)
        End If
    End Sub

    Private Sub Label5_Click(sender As Object, e As System.EventArgs) Handles Label5.MouseLeftButtonDown
        If Not Label5.Content = "" Then
            My.Application.ChangeCharacterMouseClick(Label5.Content)
        End If
    End Sub

    Private Sub Label6_Click(sender As Object, e As System.EventArgs) Handles Label6.MouseLeftButtonDown
        If Not Label6.Content = "" Then
            My.Application.ChangeCharacterMouseClick(Label6.Content)
        End If
    End Sub

#End Region

#Region "Tray Icon Click Events"

    ''' <summary>
    ''' Image1 is shown only while the pointer is over the power button Image2.
    ''' </summary>
    Private Sub Image2_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Image2.MouseEnter
        Image1.Visibility = Windows.Visibility.Visible
        Me.Cursor = System.Windows.Input.Cursors.Hand
    End Sub

    Private Sub Image2_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Image2.MouseLeave
        Image1.Visibility = Windows.Visibility.Hidden
        Me.Cursor = System.Windows.Input.Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Clicking the power button toggles enabled state the same way as the menu items.
    ''' </summary>
    Private Sub Image2_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Image2.MouseLeftButtonDown

        EnableDisableApp()

    End Sub

#End Region

#Region "Context Menu Events"
    ''' <summary>
    ''' The menu is refreshed from the settings and activation state each time it opens.
    ''' </summary>
    Private Sub Contextmenu1_Opened(sender As Object, e As RoutedEventArgs) Handles Contextmenu1.Opened
        UpdateContextMenuBasedonSettings()
    End Sub

    ''' <summary>
    ''' Both this window and the slider give up Topmost while the modal dialog is open, so the
    ''' dialog can appear above them. ShowDialog blocks until it closes, and then Topmost is
    ''' restored.
    ''' </summary>
    Private Sub MenuItemSettings_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemSettings.Click
        Topmost = False
        Slider.Topmost = False
        Dim Settings As New UserSettingsWindow
        Settings.ShowDialog()
        Slider.Topmost = True
        Topmost = True

    End Sub

    Private Sub MenuItemAbout_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemAbout.Click
        Topmost = False
        Slider.Topmost = False
        Dim DgAbout As New AboutDialog
        DgAbout.ShowDialog()
        Slider.Topmost = True
        Topmost = True
    End Sub

    ''' <summary>
    ''' Disposes the tray icon and closes the menu before closing through My.Application.MainWin,
    ''' with the flag set so Closing treats this as a deliberate exit.
    ''' </summary>
    Private Sub MenuItemExitApp_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemExitApp.Click
        ProgramManuallyClosed = True
        notifyicon1.Dispose()
        Contextmenu1.IsEnabled = False
        Contextmenu1.IsOpen = False
        My.Application.MainWin.Close()
    End Sub

    Private Sub MenuItemPALOnline_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemOnline.Click
        My.Application.OpenURL(My.Application.WebSite)
    End Sub

    Private Sub MenuItemHelp_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemHelp.Click
        My.Application.OpenURL(My.Application.HelpSite)
    End Sub

    Private Sub MenuItemUpdate_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemUpdate.Click
        ' Unlike the startup check, this runs whatever AutoUpdate is set to.
        Dim Update As New Updater
        Update.CheckForUpdatesToolStrip()
    End Sub

    Private Sub MenuItemEnableApp_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemEnableApp.Click
        EnableDisableApp()
    End Sub

    Private Sub MenuItemRegister_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemRegister.Click
        Topmost = False
        Slider.Topmost = False
        Dim DgRegister As New RegistrationWindow
        DgRegister.ShowDialog()
        Topmost = True
        Slider.Topmost = True
    End Sub

    Private Sub MenuItemQuickHelp_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemQuickHelp.Click
        Topmost = False
        Slider.Topmost = False
        Dim DgQuickHelp As New QuickHelpWindow
        DgQuickHelp.ShowDialog()
        Topmost = True
        Slider.Topmost = True
    End Sub

#End Region

#Region "Minimize/Restore the application"

    ''' <summary>
    ''' ShowApp acts only if the window is hidden, but centering always applies. For a 1920 by 1080
    ''' screen and a 270 by 105 window, Left = 825 and Top = 487.5 − 200 = 287.5.
    ''' </summary>
    Sub ShowandCenterApp()
        ShowApp()
        Left = (SystemParameters.PrimaryScreenWidth - Me.Width) / 2
        Top = ((SystemParameters.PrimaryScreenHeight - Me.Height) / 2) - 200
    End Sub

    ''' <summary>
    ''' Toggles on IsVisible.
    ''' </summary>
    Sub ShowHideMainWindow()
        If Not IsVisible Then
            ShowApp()
        ElseIf IsVisible Then
            HideApp()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless the window is Hidden. It may enable the app if EnableonRestore is set,
    ''' saves DisplayVisual, and calls Show only when the 0.1 s opacity animation from 0 to 1
    ''' completes.
    ''' </summary>
    Sub ShowApp()
        If Me.Visibility = Windows.Visibility.Hidden Then

            Dim DA As New DoubleAnimation
            DA.Duration = New Duration(TimeSpan.FromSeconds(0.1))

            If My.Settings.EnableonRestore And Not My.Settings.AppEnabled Then

                EnableApp()

            End If
            My.Settings.DisplayVisual = True
            My.Settings.Save()
            AddHandler DA.Completed, AddressOf Show

            DA.From = 0
            DA.To = 1
            Me.BeginAnimation(Control.OpacityProperty, DA)
        End If

    End Sub

    ''' <summary>
    ''' Runs whether or not the window is visible. It may disable the app if DisableonMinimize is
    ''' set, starts closing the slider content, saves DisplayVisual as False, and calls Hide when
    ''' the 0.1 s fade from 1 to 0 completes.
    ''' </summary>
    Sub HideApp()
        Dim DA As New DoubleAnimation
        DA.Duration = New Duration(TimeSpan.FromSeconds(0.1))
        If My.Settings.DisableonMinimize And My.Settings.AppEnabled Then
            DisableApp()
        End If


        HideSliderContent()
        My.Settings.DisplayVisual = False
        My.Settings.Save()
        AddHandler DA.Completed, AddressOf Hide


        DA.From = 1
        DA.To = 0
        Me.BeginAnimation(Control.OpacityProperty, DA)
    End Sub

    ''' <summary>
    ''' The menu is disabled while Activation.AppCanRun is False.
    ''' </summary>
    Sub UpdateContextMenuBasedonSettings()

        ' Disable until the application can run properly
        If Activation.AppCanRun = True Then
            Contextmenu1.IsEnabled = True
        ElseIf Activation.AppCanRun = False Then
            Contextmenu1.IsEnabled = False
        End If

        If My.Settings.DisplayVisual Then

        ElseIf Not My.Settings.DisplayVisual Then

        End If

        If My.Settings.AppEnabled Then
            MenuItemEnableApp.IsChecked = True
        ElseIf Not My.Settings.AppEnabled Then
            MenuItemEnableApp.IsChecked = False
        End If

        ' When activated, the register item and its separator are collapsed. Otherwise the item is
        ' made visible only while the app is disabled; while enabled its visibility is left as it
        ' was.
        If Activation.AppActivated = True Then
            MenuItemRegister.Visibility = Windows.Visibility.Collapsed
            Separator1.Visibility = Windows.Visibility.Collapsed
        Else
            If Not My.Settings.AppEnabled Then
                MenuItemRegister.Visibility = Windows.Visibility.Visible
            End If
        End If
    End Sub

    ''' <summary>
    ''' ApplicationSize 1, 2 or 3 selects a size; any other value leaves the current sizes. The
    ''' slider is repositioned either way.
    ''' </summary>
    Sub changesize()
        If My.Settings.ApplicationSize = 1 Then
            Call SmallSize()
        ElseIf My.Settings.ApplicationSize = 2 Then
            Call MediumSize()
        ElseIf (My.Settings.ApplicationSize = 3) Then
            Call LargeSize()
        End If
        SliderSetPos()
    End Sub

    Sub SmallSize()
        MainFontSize = 20
        AdjustLabels(1)
    End Sub
    Sub MediumSize()
        MainFontSize = 28
        AdjustLabels(1.25)
    End Sub

    Sub LargeSize()
        MainFontSize = 32
        AdjustLabels(1.5)
    End Sub

    ''' <summary>
    ''' Window and Grid3 scale with the multiple. For medium, 1.25 gives a window of 337.5 by 131.25
    ''' and Grid3 of 35; small keeps 270 by 105 and 28. Font size comes from MainFontSize, which the
    ''' caller sets first.
    ''' </summary>
    Sub AdjustLabels(ByVal SizeMultiple As Decimal)
        Dim BaseWidth As Integer = 270
        Dim BaseHeight As Integer = 105
        Dim BaseGridWidth As Integer = 28

        Me.Width = (SizeMultiple * BaseWidth)
        Me.Height = SizeMultiple * BaseHeight
        Grid3.Width = (SizeMultiple * BaseGridWidth)

        Label1.FontSize = MainFontSize
        Label2.FontSize = MainFontSize
        Label3.FontSize = MainFontSize
        Label4.FontSize = MainFontSize
        Label5.FontSize = MainFontSize
        Label6.FontSize = MainFontSize

    End Sub

#End Region

    ''' <summary>
    ''' Exceptions from DragMove are swallowed, so a press that cannot start a drag does nothing. No
    ''' drag starts while the menu is open.
    ''' </summary>
    Private Sub MainWindow_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        If Not Contextmenu1.IsOpen Then
            Try
                Me.DragMove()
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Despite its name this button only toggles visibility, and then shows the minimize notice
    ''' when MinimizeDialog is set.
    ''' </summary>
    Private Sub BTNExit_Click(sender As Object, e As RoutedEventArgs) Handles BTNExit.Click


        ShowHideMainWindow()
        If My.Settings.MinimizeDialog Then
            Dim Dg As New MinimizeNoticeWindow
            Dg.ShowDialog()
        End If


    End Sub

    ''' <summary>
    ''' The arrow image and the rectangle behind it both toggle the slider.
    ''' </summary>
    Private Sub IMGSlider_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles IMGSlider.MouseLeftButtonDown
        If SliderIsOpen Then
            HideSliderContent()
        Else
            SliderOpen()
        End If
    End Sub

    Private Sub RectSlider_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles RectSlider.MouseLeftButtonDown
        If SliderIsOpen Then
            HideSliderContent()
        Else
            SliderOpen()
        End If
    End Sub

    ''' <summary>
    ''' Runs when the content fade from HideSliderContent completes, and collapses Border1 from 760
    ''' by 640 to zero over 0.15 s.
    ''' </summary>
    Sub SliderClose()

        Dim HeightAnimation As New DoubleAnimation
        Dim WidthAnimation As New DoubleAnimation

        Slider.SliderGrid.Visibility = Visibility.Hidden

        ' This window is closed when the height animation ends, even if a click has opened a new
        ' slider meanwhile. The width animation has the same duration and ends at the same time.
        Dim ClosingSlider As SliderWindow = Slider
        AddHandler HeightAnimation.Completed, Sub() CloseSliderWindow(ClosingSlider)
        HeightAnimation.From = 640
        HeightAnimation.To = 0
        WidthAnimation.From = 760
        WidthAnimation.To = 0
        HeightAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.15))
        WidthAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.15))
        Slider.Border1.BeginAnimation(FrameworkElement.HeightProperty, HeightAnimation)
        Slider.Border1.BeginAnimation(FrameworkElement.WidthProperty, WidthAnimation)
        SliderIsOpen = False

    End Sub

    ''' <summary>
    ''' Sets the arrow to point down, fades the slider content out over 0.15 s, and only then calls
    ''' SliderClose, so the border shrinks after the content has vanished.
    ''' </summary>
    Sub HideSliderContent()

        Dim DownArrowImage As New BitmapImage(New Uri("/Image/downarrow.png", UriKind.Relative))
        IMGSlider.Source = DownArrowImage
        Dim OpacityAnimation As New DoubleAnimation
        AddHandler OpacityAnimation.Completed, AddressOf SliderClose
        OpacityAnimation.From = 1
        OpacityAnimation.To = 0
        OpacityAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.15))
        Slider.SliderGrid.BeginAnimation(UIElement.OpacityProperty, OpacityAnimation)

    End Sub

    Sub CloseSliderWindow(ClosingSlider As SliderWindow)
        ClosingSlider.Close()
    End Sub

    ''' <summary>
    ''' A new window is built on each open. It is kept fully transparent until SliderSetPos has
    ''' placed it, then Border1 grows from zero to 760 by 640 over 0.25 s. ShowContent fades the
    ''' content in once the height animation completes.
    ''' </summary>
    Sub SliderOpen()
        Dim UpArrowImage As New BitmapImage(New Uri("/Image/uparrow.png", UriKind.Relative))
        IMGSlider.Source = UpArrowImage

        Slider = New SliderWindow
        Slider.SliderGrid.Opacity = 0
        Slider.Opacity = 0
        Slider.Show()
        SliderSetPos()

        Slider.Opacity = 100

        Dim HeightAnimation As New DoubleAnimation
        Dim WidthAnimation As New DoubleAnimation
        AddHandler HeightAnimation.Completed, AddressOf ShowContent
        HeightAnimation.From = 0
        HeightAnimation.To = 640
        WidthAnimation.From = 0
        WidthAnimation.To = 760
        HeightAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.25))
        WidthAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.25))
        Slider.Border1.BeginAnimation(FrameworkElement.HeightProperty, HeightAnimation)
        Slider.Border1.BeginAnimation(FrameworkElement.WidthProperty, WidthAnimation)
        SliderIsOpen = True

    End Sub

    ''' <summary>
    ''' Fades in the content of the current Slider over 0.25 s, after its border has finished
    ''' growing.
    ''' </summary>
    Sub ShowContent()
        Dim OpacityAnimation As New DoubleAnimation
        OpacityAnimation.From = 0
        OpacityAnimation.To = 1
        OpacityAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.25))
        Slider.SliderGrid.BeginAnimation(UIElement.OpacityProperty, OpacityAnimation)

    End Sub

    ''' <summary>
    ''' Centres the slider horizontally under this window. For example, Left 825, width 270 and
    ''' slider 1000 give xpos = 825 + (270 − 1000) / 2 = 460.
    ''' </summary>
    Sub SliderSetPos()
        'Make the slider and main window align to center correctly
        Slider.Width = 1000

        Dim Sliderheight As Integer
        Dim Topy As Integer

        Sliderheight = CInt(Slider.SliderGrid.ActualHeight)
        Topy = CInt(Top)

        ' If the slider would run past the bottom of the primary screen, it goes above the window,
        ' 10 pixels clear. For example, Top 900 and height 640 on a 1080 screen give 1540 ≥ 1080,
        ' so ypos = 250. Otherwise it overlaps the window's bottom edge by 25 pixels.
        If Topy + Sliderheight >= SystemParameters.PrimaryScreenHeight Then
            xpos = CInt(Left + ((ActualWidth - Slider.ActualWidth) / 2))
            ypos = CInt(Top - Sliderheight - 10)

        Else
            xpos = CInt(Left + ((ActualWidth - Slider.ActualWidth) / 2))
            ypos = CInt(Top + ActualHeight - 25)
        End If

        Slider.Left = xpos
        Slider.Top = ypos
    End Sub

    ''' <summary>
    ''' The hand cursor marks the exit and menu buttons as clickable while hovered.
    ''' </summary>
    Private Sub BTNExit_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles BTNExit.MouseEnter
        Me.Cursor = System.Windows.Input.Cursors.Hand
    End Sub

    Private Sub BTNExit_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles BTNExit.MouseLeave
        Me.Cursor = System.Windows.Input.Cursors.Arrow
    End Sub

    Private Sub BTN_Menu_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles BTN_Menu.MouseEnter
        Me.Cursor = System.Windows.Input.Cursors.Hand
    End Sub

    Private Sub BTN_Menu_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles BTN_Menu.MouseLeave
        Me.Cursor = System.Windows.Input.Cursors.Arrow
    End Sub

    ''' <summary>
    ''' The menu button toggles Contextmenu1 open or closed.
    ''' </summary>
    Private Sub BTN_Menu_Click(sender As Object, e As RoutedEventArgs) Handles BTN_Menu.Click

        If Contextmenu1.IsOpen Then
            Contextmenu1.IsOpen = False
        Else
            Contextmenu1.IsOpen = True
        End If
    End Sub

    ''' <summary>
    ''' A right-click on Grid1 keeps Contextmenu1 closed, so the menu opens only from the menu
    ''' button.
    ''' </summary>
    Private Sub Grid1_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Grid1.MouseRightButtonDown
        'Disallow the context menu from being opened
        Contextmenu1.IsOpen = False
    End Sub

    ''' <summary>
    ''' Hovering either the rectangle or the arrow image tints the rectangle, so both behave as one
    ''' slider button.
    ''' </summary>
    Private Sub RectSlider_MouseEnter(sender As Object, e As MouseEventArgs) Handles RectSlider.MouseEnter
        Me.Cursor = System.Windows.Input.Cursors.Hand
        RectSlider.Fill = New SolidColorBrush(Colors.AliceBlue)
    End Sub

    Private Sub RectSlider_MouseLeave(sender As Object, e As MouseEventArgs) Handles RectSlider.MouseLeave
        Me.Cursor = System.Windows.Input.Cursors.Arrow
        RectSlider.Fill = Nothing
    End Sub

    Private Sub IMGSlider_MouseEnter(sender As Object, e As MouseEventArgs) Handles IMGSlider.MouseEnter
        Me.Cursor = System.Windows.Input.Cursors.Hand
        RectSlider.Fill = New SolidColorBrush(Colors.AliceBlue)
    End Sub

    Private Sub IMGSlider_MouseLeave(sender As Object, e As MouseEventArgs) Handles IMGSlider.MouseLeave
        Me.Cursor = System.Windows.Input.Cursors.Arrow
        RectSlider.Fill = Nothing
    End Sub

    ''' <summary>
    ''' Handled like the other modal dialogs: Topmost is dropped on both windows and restored after
    ''' the dialog closes.
    ''' </summary>
    Private Sub MenuItemCharChart_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemCharChart.Click
        Dim DgCharChart As New CharChartWindow
        Topmost = False
        Slider.Topmost = False
        DgCharChart.ShowDialog()
        Slider.Topmost = True
        Topmost = True
    End Sub
End Class
