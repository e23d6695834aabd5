''' <summary>
''' Reads download details from a version XML file next to the executable, downloads a setup file on
''' a background thread while a timer shows progress, then runs that setup. Load fills the private
''' fields from the XML, and Main deletes any old setup file and starts two threads: one for the
''' download and one that only starts the 50 ms timer. Each timer tick moves onto the UI thread and
''' measures progress from the growing file's length against the expected size. When the download
''' thread has finished, the tick deletes version.xml and launches the setup. Closing the form
''' during a download sets Stoppedbyuser so the downloader's catch stays silent, then deletes
''' version.xml and exits.
''' </summary>
Public Class UpdaterForm
    Public Stoppedbyuser As Boolean
    Friend WithEvents Timer1 As System.Timers.Timer = New System.Timers.Timer
    Private OnlineFilesize As Int32
    Public StartUpPath As String = My.Application.Info.DirectoryPath
    Private LocalFileSize As Int32
    Private PreviousLocalFileSize As Int32 = 1
    Private DownloaderThread As Threading.Thread
    Private ProgressThread As Threading.Thread
    Private Downloader As New System.Net.WebClient
    Private SetupFileLocation As String
    Private URL As String
    Private ApplicationName As String
    Private ProgramDataSubFolder As String
    Public VersionUpdaterDataSet As New DataSet


    Private Sub UpdaterForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RetrieveApplicationInformation()
        Main()
    End Sub

    Public Sub RetrieveApplicationInformation()
        Try
            ' If the file cannot be read, the message is shown and End terminates the whole
            ' process, so the lines below never run without data.
            VersionUpdaterDataSet.ReadXml(StartUpPath & "\version.xml", XmlReadMode.ReadSchema) 'read the version XML file from the installation directory.
        Catch ex As Exception
            MsgBox("Version file not found.  Please download the update by visiting http://www.northwind-apps.example/", MsgBoxStyle.Exclamation)
            End
        End Try
        ' Values are found by position, in column 1 of rows 0 to 3, so the order of rows in the
        ' XML decides which field gets which value.
        OnlineFilesize = VersionUpdaterDataSet.Tables(0).Rows(0)(1) 'INT32 value for byte size of new setup file
        SetupFileLocation = VersionUpdaterDataSet.Tables(0).Rows(1)(1) 'Path and file location of the new setup file.
        URL = VersionUpdaterDataSet.Tables(0).Rows(2)(1) 'URL of the new setup file and address to download the file from.
        ApplicationName = VersionUpdaterDataSet.Tables(0).Rows(3)(1) 'Name of the application that needs to be updated.
    End Sub

    Public Sub Main()
        Timer1.Interval = 50 'timer to display download progress every 50 milliseconds
        MsgBox("Press OK to download the updated setup files.  If you are not connected to the internet, please do so now.  If the program appears to hang, please be patient and allow it to complete.  The update may take several minutes to download.", MsgBoxStyle.Information, "Updater Application")
        Me.Show()
        Me.BringToFront()

        ' Progress is measured from this file's length, so a leftover copy would show progress
        ' before any bytes arrive.
        If My.Computer.FileSystem.FileExists(SetupFileLocation) Then 'checks to see if set up file already exists.  If so, deletes it.
            My.Computer.FileSystem.DeleteFile(SetupFileLocation)
        End If

        Try
            DownloaderThread = New Threading.Thread(AddressOf DownloaderThreadSub)
            DownloaderThread.Start()
            ProgressThread = New Threading.Thread(AddressOf DisplayProgress) 'display progress thread
            ProgressThread.TrySetApartmentState(Threading.ApartmentState.MTA)
            ProgressThread.Priority = Threading.ThreadPriority.Lowest
            ProgressThread.Start()
        Catch ex As Exception
            Me.Close()
            MsgBox("An error has occurred with your internet connection.  Please connect and retry.  Updates can be found @ http://www.bluefield.example/.", MsgBoxStyle.Exclamation, "Error: No Web Connection Found")
            End

        End Try

    End Sub
    ' Delegate to invoke form methods from a different thread.
    Public Delegate Sub CrossThreadInvParaMC()

    ' This sub is started on a separate thread.
    Sub DisplayProgress()
        ' This thread ends right after starting the timer; Elapsed events run on thread-pool
        ' threads, not on ProgressThread.
        Timer1.Enabled = True
        Timer1.Start()
    End Sub

    Sub Timer1_Elapsed() Handles Timer1.Elapsed
        Try
            ' Controls may only be touched from the UI thread, so the handler calls itself again
            ' through Invoke, which waits until that call finishes, and then returns.
            If ProgressBar1.InvokeRequired Or Label3.InvokeRequired Then
                Dim d As New CrossThreadInvParaMC(AddressOf Timer1_Elapsed)
                Me.Invoke(d, Nothing)
                Return
            End If
        Catch ex As Exception
        End Try
        ProgressBar1.Maximum = OnlineFilesize
        ProgressBar1.Minimum = 0
        Dim percentage As Integer

        Try
            If My.Computer.FileSystem.FileExists(SetupFileLocation) Then
                Dim SetupFile = New System.IO.FileInfo(SetupFileLocation)
                PreviousLocalFileSize = LocalFileSize
                LocalFileSize = SetupFile.Length
                ' "/" divides as Double here, so 2,500,000 of 10,000,000 bytes gives 0.25 * 100 =
                ' 25 before the result is stored as an Integer.
                percentage = (LocalFileSize / OnlineFilesize) * 100

                If percentage > 0 Then
                    ' The step is the growth since the last tick, so the steps add up to the
                    ' current length: going from 300,000 to 450,000 bytes adds 150,000.
                    ProgressBar1.Step = LocalFileSize - PreviousLocalFileSize
                    ProgressBar1.PerformStep()
                    Label3.Text = percentage.ToString & "%"
                End If
            End If
            Me.Update()
            Label3.Update()
            ProgressBar1.Update()
        Catch ex As Exception
        End Try

        ' Calls queued before the timer stopped find it disabled, so the prompt and the setup run once.
        If DownloaderThread.IsAlive = False And Timer1.Enabled Then
            Timer1.Stop()
            Timer1.Enabled = False
            MsgBox("Press OK to Run Setup File", MsgBoxStyle.Information, "Updater Application")
            ' version.xml is deleted before the setup starts, so running the updater again shows
            ' the "not found" message.
            Cleanup()
            RunFile()
            End
        End If
    End Sub

    Sub DownloaderThreadSub()
        'Downloads the setup file
        Try
            ' DownloadFile blocks until the file is complete, which keeps this thread alive; the
            ' timer reads that as "still downloading".
            Downloader.DownloadFile(URL, SetupFileLocation)
        Catch ex As Exception
            ' When the form closes, it sets Stoppedbyuser before aborting this thread, so this
            ' error message appears only for failures the user did not cause.
            If Stoppedbyuser = False Then
                MsgBox("An error has occurred with your internet connection.  Please connect and retry.  Updates can be found @ http://www.tallpine.example/.", MsgBoxStyle.Exclamation, "Error: No Web Connection Found")
                End
            End If
        End Try
    End Sub


    Private Sub UpdaterForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Once the download thread has ended, closing takes no special action.
        If DownloaderThread.IsAlive Then
            Stoppedbyuser = True
            DownloaderThread.Abort()
            ' Turning the timer off keeps a pending tick from seeing the ended thread and
            ' launching the setup.
            Timer1.Enabled = False
            Cleanup()
            MsgBox("Update has been cancelled by user.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Updater Application")
            End
        End If
    End Sub

    Public Sub Cleanup()
        Try
            My.Computer.FileSystem.DeleteFile(StartUpPath & "\version.xml")
        Catch ex As Exception

        End Try
    End Sub

    Public Sub RunFile()
        Dim setup As New Process()
        ' The setup runs as its own process, so it keeps running after the updater ends with End.
        Dim setupstartinfo As New ProcessStartInfo(SetupFileLocation)
        setup.StartInfo = setupstartinfo
        setup.Start()
    End Sub
End Class
