' Lets the user view and change the application's stored preferences through checkboxes and a
' three-way size choice. When the window loads, UpdateSettingsCheckBoxes copies the current
' My.Settings values into the controls. After that, each checkbox click or radio selection writes
' its value straight into My.Settings in memory. Button1 saves the settings, reapplies the main
' window's visibility and updates the startup registration, but leaves the dialog open. Button3
' does the same, with a resize in place of the visibility step, and then closes. Button2 only
' closes the dialog and never calls Save.
Imports System.Windows.Controls

Public Class UserSettingsWindow


    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Reads the checkbox itself rather than My.Settings.ShowOnStartup, so the startup registration
    ''' follows whatever is ticked at the moment of the call. The application's startup path is
    ''' passed only when registering.
    ''' </summary>
    Sub ShowatStartup() 'create a regkey on system startup
        If StartupShowCheckbox.IsChecked = True Then
            Registration.SystemRegistry.ShowonStartup(My.Application.StartupPath)
        Else
            Registration.SystemRegistry.DoNotShowonStartup()
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button2.Click
        Me.Close()  'Close the Settings Dialog
    End Sub

    Private Sub Button1_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button1.Click

        ' Saving comes before the main window calls, so the stored values are already persisted
        ' when the visibility is reapplied.
        My.Settings.Save()   'Save application settings
        My.Application.MainWin.SetInitialVisibility()   'Set Visibility change to the Exception Window

        ShowatStartup() 'Add or Remove Application from Startup Registry Key
    End Sub

    Private Sub Button3_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button3.Click

        ' Same order as Button1, but the main window is resized instead, and the dialog closes
        ' afterwards.
        My.Settings.Save() 'Save application settings
        My.Application.MainWin.changesize()    'Change the size of the Exception Window (Calls the change size from APP / MainWin Object)
        ShowatStartup() 'Add or Remove Application from Startup Registry Key
        Me.Close()  'Close the Settings Dialog
    End Sub

    Private Sub DisableCheckBox_Click(sender As Object, e As Windows.RoutedEventArgs) Handles DisableCheckBox.Click
        ' IsChecked is a nullable Boolean. If it is Nothing, neither comparison holds, so the
        ' stored setting is left unchanged.
        If DisableCheckBox.IsChecked = True Then
            My.Settings.DisableonMinimize = True
        ElseIf DisableCheckBox.IsChecked = False Then
            My.Settings.DisableonMinimize = False
        End If
    End Sub

    Private Sub EnableonRestoreChkBox_Click(sender As Object, e As Windows.RoutedEventArgs) Handles EnableonRestoreChkBox.Click
        If EnableonRestoreChkBox.IsChecked = True Then
            My.Settings.EnableonRestore = True
        ElseIf EnableonRestoreChkBox.IsChecked = False Then
            My.Settings.EnableonRestore = False
        End If
    End Sub

    Sub UpdateSettingsCheckBoxes() 'Update the values of settings after reloading or restore to default
        If My.Settings.AutoUpdate = True Then
            AutoUpdateCheckbox.IsChecked = True
        ElseIf My.Settings.AutoUpdate = False Then
            AutoUpdateCheckbox.IsChecked = False
        End If
        If My.Settings.ShowOnStartup = True Then
            StartupShowCheckbox.IsChecked = True
        ElseIf My.Settings.ShowOnStartup = False Then
            StartupShowCheckbox.IsChecked = False
        End If
        If My.Settings.DisableonMinimize = True Then
            DisableCheckBox.IsChecked = True
        ElseIf My.Settings.DisableonMinimize = False Then
            DisableCheckBox.IsChecked = False
        End If
        If My.Settings.EnableonRestore = True Then
            EnableonRestoreChkBox.IsChecked = True
        ElseIf My.Settings.EnableonRestore = False Then
            EnableonRestoreChkBox.IsChecked = False
        End If
        ' The stored size maps to the radio buttons out of name order: 1 selects RadioButton1, 2
        ' selects RadioButton3 and 3 selects RadioButton2, matching the Checked handlers below.
        ' Any other value leaves the radio buttons as they were. Setting IsChecked here raises
        ' those handlers, which write the same code back.
        If My.Settings.ApplicationSize = 1 Then
            RadioButton1.IsChecked = True
        ElseIf My.Settings.ApplicationSize = 2 Then
            RadioButton3.IsChecked = True
        ElseIf My.Settings.ApplicationSize = 3 Then
            RadioButton2.IsChecked = True
        End If
    End Sub

    ''' <summary>
    ''' Each Checked handler clears the other two buttons and then stores its own size code, so only
    ''' the last selection remains in ApplicationSize.
    ''' </summary>
    Private Sub RadioButton1_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButton1.Checked
        RadioButton2.IsChecked = False
        RadioButton3.IsChecked = False
        My.Settings.ApplicationSize = 1
    End Sub

    Private Sub RadioButton3_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButton3.Checked
        RadioButton2.IsChecked = False
        RadioButton1.IsChecked = False
        My.Settings.ApplicationSize = 2
    End Sub

    Private Sub RadioButton2_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButton2.Checked
        RadioButton1.IsChecked = False
        RadioButton3.IsChecked = False
        My.Settings.ApplicationSize = 3
    End Sub

    Private Sub StartupShowCheckbox_Click(sender As Object, e As Windows.RoutedEventArgs) Handles StartupShowCheckbox.Click
        ' Unlike the Disable and EnableonRestore handlers, this Else also catches a Nothing state
        ' and stores False.
        If StartupShowCheckbox.IsChecked = True Then
            My.Settings.ShowOnStartup = True
        Else
            My.Settings.ShowOnStartup = False

        End If

    End Sub

    ''' <summary>
    ''' Fills the controls from the saved settings once the window has loaded, before the user can
    ''' change anything.
    ''' </summary>
    Private Sub UserSettingsWindow_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        UpdateSettingsCheckBoxes()
    End Sub

    Private Sub StartupShowCheckbox_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles StartupShowCheckbox.Checked

    End Sub

    Private Sub AutoUpdateCheckbox_Click(sender As Object, e As Windows.RoutedEventArgs) Handles AutoUpdateCheckbox.Click
        If AutoUpdateCheckbox.IsChecked = True Then
            My.Settings.AutoUpdate = True
        Else
            My.Settings.AutoUpdate = False

        End If
    End Sub

    Private Sub AutoUpdateCheckbox_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles AutoUpdateCheckbox.Checked

    End Sub
End Class
