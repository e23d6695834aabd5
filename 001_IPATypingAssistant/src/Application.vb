Imports System.Security.Cryptography
Imports System.Windows
Imports Registration

Partial Public Class Application
    Inherits System.Windows.Application

    '   The following variables are used throughout this application
    Public AppDataFolder As String = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
    ''' <summary>
    ''' The license file checked in CheckActivationStatus is read from this folder, and
    ''' CreateProgramFolder makes sure it exists.
    ''' </summary>
    Public ApplicationPath As String = AppDataFolder & "\Calsavex\" & My.Application.Info.ProductName
    Public StartupPath As String = My.Application.Info.DirectoryPath
    Public MSGBoxTitle As String = "IPA Typing Assistant"
    Public WebSite As String = "http://www.calsavexsoftware.example/"
    Public ActivationURL As String = "http://calsavexsoftware.example/activation-code-request"
    Public ErrorReportSite As String = "http://errorreports.example/reporting/errorreport.php"
    Public HelpSite As String = "http://calsavexsoftware.example/ipa-typing-assistant-help"
    Public MaxRuns As Integer = 100    '   Maximum Number of days before the program is expired.

    '   The following variables are used to identify the computer this application is installed on.
    Public ProcID As String
    Public MBID As String
    Public PCHardwareID As String                           ' Processor ID concatenated with the Motherboard ID

    '   The following is used to fire the code that generates the startup screen.
    Public HideSplash As Boolean = False

    '   The following variables are global variables and objects that can be used anywhere in the application.
    Public IPACharSentViaUserClick As Boolean               ' The purpose of this flag is to prevent the keyboardhooksendkeys procedure from firing while the chart is clicked
    Public HookRunning As Boolean                           ' The purpose of this flag is to check if we are running in a UI update loop

    '   The folowing creates the main window.
    Public MainWin As New MainWindow
    Public PhonemeDataSet As New DataSet
    Public IPAChartDataSet As New DataSet
    Public OtherSymbolsDataSet As New DataSet
    Public VoiceImplosivesDataSet As New DataSet
    Public ClicksDataSet As New DataSet
    Public EjectivesDataSet As New DataSet
    Public Diacritics1Dataset As New DataSet
    Public Diacritics2Dataset As New DataSet
    Public Diacritics3Dataset As New DataSet
    Public Diacritics4Dataset As New DataSet
    Public Tones1DataSet As New DataSet
    Public Tones2DataSet As New DataSet

    Public StartupTF As Boolean = True

    ''' <summary>
    ''' ActivateMe runs before anything else so that, when SessionEnding comes back True, the
    ''' application shuts down without reading hardware IDs, touching the registry or loading the
    ''' symbol tables.
    ''' </summary>
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        '   The following section of code checks off earlier settings
        My.Settings.Upgrade()
        '   If the following line of code gives you trouble, then you probably have a different program activating on your machine that cannot be Catious.
        Dim SessionEnding As Boolean = False
        ActiveWindow.ActivateMe(SessionEnding)
        If SessionEnding Then
            System.Windows.Application.Current.Shutdown()
        Else
            GetSystemInformation()                                          '   Obtains the Processor and Motherboard ID from the local computer.
            CreateProgramFolder()                                           '   Creates a program folder in the AppData Folder and an application data folder in the program folder.
            CommandLineArguments(e)                                         '   Checks for any arguments sent in from the command line and acts accordingly.
            ReadIPAChartData()                                              '   Reads the appl;ication data into the program and prepares the data.
            ShowonStartupcheck()                                            '   Checks if an older versiohn of the program is currently running and if it is set to run on startup; then it sets up registry info to help it load faster next time.
        End If ' from session ending
    End Sub

    ''' <summary>
    ''' Only the first argument is checked, and only the exact lower-case text "hidesplash" matches.
    ''' With no arguments HideSplash keeps its current value, which starts as False.
    ''' </summary>
    Public Sub CommandLineArguments(e As StartupEventArgs)
        '   The command line arguments are used to turn off the splash screen.
        '   In the properties section; the debug tab is checked and the command line arguments is set to "hidesplash" without the quotes.
        Dim CommandLine As List(Of String) = e.Args.ToList()                ' Checks for the existence of any command line arguments and store their values in an array.
        If CommandLine.Count > 0 Then                                       ' If there are some command line arguments
            If CommandLine(0) = "hidesplash" Then HideSplash = True Else HideSplash = False
        End If
    End Sub

    ''' <summary>
    ''' A failure to create the folder is swallowed, and the registry key check below still runs
    ''' either way.
    ''' </summary>
    Public Sub CreateProgramFolder()
        Try
            If My.Computer.FileSystem.DirectoryExists(ApplicationPath) = False Then
                My.Computer.FileSystem.CreateDirectory(ApplicationPath)
            End If
        Catch ex As Exception
            '   This procedure will halt if there is no local data folder to store the data folder.
        End Try
        '   Create the Startup Registry Key.
        SystemRegistry.CheckRegforProgramKey(My.Application.Info.ProductName)
    End Sub

    Public Sub ShowonStartupcheck()
        If My.Settings.ShowOnStartup Then
            SystemRegistry.ShowonStartup(My.Application.StartupPath)
        End If
    End Sub

    Public Sub ACLControl(Folder As String)
        '   This procedures assures that you have full control of files and folders in that directory.
        Try
            Dim InfoDir As New System.IO.DirectoryInfo(Folder)
            Dim ACL As System.Security.AccessControl.DirectorySecurity = InfoDir.GetAccessControl()
            Dim CurrentUserName As String = Environment.UserDomainName & "\" & Environment.UserName
            ACL.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(CurrentUserName, System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow))
            System.IO.Directory.SetAccessControl(Folder, ACL)
        Catch ex As Exception
            MsgBox("You are running " & My.Application.Info.ProductName & " under a user account with limited permissions.  The program cannot run.  Please restart the application under a less restrictive user account or run this program as an Administrator.", MsgBoxStyle.Information)
            '   Report Error
            ErrorReport.GenerateReport("ACL Control Error", "ACL Control Error", ErrorReportSite)
            End
        End Try
    End Sub

    Public Sub GetSystemInformation()
        '   This procedure obtains Hardware Identification values that will be used to lock the appliocation to a particular computer.
        '   Hardware is a more stable form of identification than the Network paramenters (IP, Mac addess, Gateway, etc...)
        ProcID = GetSysInfo.GetProcessorId()
        MBID = GetSysInfo.GetMotherBoardID()
        ' The IDs are joined with no separator, e.g. "ABC" and "123" give "ABC123", so the
        ' activation check depends on this exact order.
        PCHardwareID = ProcID & MBID
    End Sub

    ''' <summary>
    ''' Sets Activation.AppCanRun, which ShowMainWin reads, so this must finish before the main
    ''' window is shown.
    ''' </summary>
    Public Sub CheckActivationStatus()
        '   The Activation Status takes appice in steps.
        '   Step #1:  Check for an Activation file.  If the assets are present, then proceed to the main window.
        '   Step #2:  Check the registry to see when the program was first run.  This produces a number that is stored in a seperate part of the regstry.
        '             This requires decoding.  If it isn't present, then something has to be done with the information.

        '   This procedure determines if an activation file is present, if it is present does it contain the neccessary assets, and does the activation match the computer its running on.
        '   Regardless, if things don't pass mustard, the registration window will show.
        Dim AppName As String = My.Application.Info.ProductName

        Activation.CheckActivation(AppName, ApplicationPath & "\" & Activation.LicenseFileName, PCHardwareID, False,
            My.Resources._public)

        If Activation.AppActivated = False Then
            ' This is used to check if the program is on it's first day.
            ' This is only done if the program is not activated.
            SystemRegistry.CheckEvaluationInfo(My.Application.Info.ProductName)
            ' The block is entered when DaysRun is over the limit or a Discrepancy is reported.
            ' With a limit of 30, DaysRun 30 still runs and 31 is blocked.
            If SystemRegistry.DaysRun > SystemRegistry.DaysBeforeRegNeeded Or SystemRegistry.Discrepancy Then
                ' If the numbers are greater than or equatl to the maxdays, then something has to be done
                If SystemRegistry.DaysRun >= SystemRegistry.DaysBeforeRegNeeded Then
                    My.Settings.ShowOnStartup = False
                    SystemRegistry.DoNotShowonStartup()
                    My.Settings.Save()
                End If
                ' With AppCanRun False, ShowMainWin never shows the main window. The registration
                ' dialog is modal, so this call does not return until it closes.
                Activation.AppCanRun = False
                My.Settings.AppEnabled = False
                MainWin.Contextmenu1.IsEnabled = False
                MainWin.Hide()
                Dim RegistrationWin As New RegistrationWindow
                RegistrationWin.ShowDialog()

            Else
                Activation.AppCanRun = True
            End If ' from MaxDays

               ' This is an else function that executes if the appication is activated.
        ElseIf Activation.AppActivated = True Then
            Activation.AppCanRun = True
            ' Once activated, the register menu item and its separator are hidden.
            MainWin.MenuItemRegister.Visibility = Visibility.Collapsed
            MainWin.Separator1.Visibility = Visibility.Collapsed
        End If ' From AppActivated
    End Sub

    Public Sub ShowMainWin()
        CheckActivationStatus()
        If Activation.AppCanRun Then
            MainWin = MainWindow
            MainWin.Show()
        End If
    End Sub


    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ' The value labelled "Line Number" is the frame count of the exception's stack trace.
        ' e.Handled is never set, so the exception still goes on to default handling after the
        ' report.
        Dim err As New System.Diagnostics.StackTrace(e.Exception, True)
        ErrorReport.GenerateReport("Line Number: " & err.FrameCount.ToString & " _ " & "Error: " & e.Exception.ToString, e.Exception.Message, ErrorReportSite)
    End Sub
End Class
