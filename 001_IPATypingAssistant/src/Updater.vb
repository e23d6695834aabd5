Imports System.Net
Imports System.Threading
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.AccessControl

Public Class Updater
    ''' <summary>
    ''' The version file is fetched from here and saved as version.xml in ApplicationPath, the
    ''' folder where every other method reads and writes it.
    ''' </summary>
    Dim URL As String = My.Application.WebSite + "download/ITA/version.xml"
    Public URLDownload As String = ""
    ''' <summary>
    ''' The leading backslash lets this name be appended straight onto a directory path, and
    ''' likewise for SetupFileName.
    ''' </summary>
    Dim UpdaterAppName As String = "\UpdaterApplication2.exe"
    Dim SetupFileName As String = "\ITASetup.exe"
    Public UpDateAvailable As Boolean
    Public SenderRoutine As String
    Public ConnectedtoInternet As Boolean
    Dim UpdaterDataSet As New DataSet
    Dim VersionNoNew As Version

    ''' <summary>
    ''' SenderRoutine is set before the thread starts, so CheckForUpdates sees it. "ToolStripMenu"
    ''' also turns on the "no new updates" and "no internet" messages.
    ''' </summary>
    Public Sub CheckForUpdatesToolStrip()
        Dim SearchThread As System.Threading.Thread = New System.Threading.Thread(AddressOf CheckForUpdates)
        SenderRoutine = "ToolStripMenu"
        SearchThread.Start()
    End Sub

    ''' <summary>
    ''' This quiet variant still shows the update prompt and the updater failure message, but says
    ''' nothing when there is no update or no connection.
    ''' </summary>
    Public Sub CheckForUpdatesNotToolStrip()
        Dim SearchThread As System.Threading.Thread = New System.Threading.Thread(AddressOf CheckForUpdates)
        SenderRoutine = "NotToolStripMenu"
        SearchThread.Start()
    End Sub

    Public Sub CheckVersionStatus()
        CreateUpdaterDataSet()

        ' The running version is taken from row 0, column 0 of the freshly built local table
        ' before the dataset is replaced by the downloaded file.
        Dim VersionNoOld As Version = New Version(UpdaterDataSet.Tables(0).Rows(0)(0))

        UpDateAvailable = False

        Try
            ' Reset drops the local table so ReadXml loads the downloaded schema and rows alone.
            ' Any failure, such as a bad version string or fewer than three rows, falls to the
            ' empty Catch with UpDateAvailable left False.
            UpdaterDataSet.Reset()
            UpdaterDataSet.ReadXml(My.Application.ApplicationPath + "\version.xml", XmlReadMode.ReadSchema)
            VersionNoNew = New Version(UpdaterDataSet.Tables(0).Rows(0)(0))
            ' Row 2 is the URL row in the layout CreateUpdaterDataSet writes, so the downloaded
            ' file must keep that row order.
            URLDownload = UpdaterDataSet.Tables(0).Rows(2)(1)

            If VersionNoNew > VersionNoOld Then
                UpDateAvailable = True
                MergeDataSetWithOnlineInfo()
            Else
                UpDateAvailable = False
            End If

        Catch ex As Exception
        End Try

    End Sub

    Public Sub CheckForUpdates()
        Dim WebClient As New WebClient

        If My.Computer.FileSystem.FileExists(My.Application.ApplicationPath + "\version.xml") Then
            Try
                File.Delete(My.Application.ApplicationPath + "\version.xml")
            Catch ex As Exception
            End Try
        End If
        Try
            ' Download success alone decides ConnectedtoInternet; any failure, not only a missing
            ' connection, counts as offline.
            WebClient.DownloadFile(URL, My.Application.ApplicationPath + "\version.xml")
            ConnectedtoInternet = True
        Catch ex As Exception
            ConnectedtoInternet = False
        End Try

        If ConnectedtoInternet Then
            CheckVersionStatus()

            If UpDateAvailable Then
                Dim MsgBoxResult As MsgBoxResult = MsgBox("There is a new version available for download.  Press OK to exit and continue with the update.", MsgBoxStyle.OkCancel, My.Application.MSGBoxTitle)
                If MsgBoxResult = MsgBoxResult.Ok Then
                    Try
                        ' The old copy is deleted first because CopyFile without an overwrite flag
                        ' throws if the target already exists.
                        File.Delete(My.Application.ApplicationPath + UpdaterAppName)
                    Catch ex As Exception
                    End Try
                    Try
                        My.Computer.FileSystem.CopyFile(My.Application.Info.DirectoryPath & UpdaterAppName, My.Application.ApplicationPath + UpdaterAppName)
                        Dim p As New Process
                        Dim info As New ProcessStartInfo(My.Application.ApplicationPath + UpdaterAppName)
                        p.StartInfo = info
                        ' After the updater starts, End stops this whole application, including
                        ' the UI thread, not just the worker thread.
                        p.Start()
                        End
                    Catch ex As Exception
                        MsgBox("The updater could not be started: " & ex.Message, MsgBoxStyle.Exclamation, My.Application.MSGBoxTitle)
                    End Try

                ElseIf MsgBoxResult = MsgBoxResult.Cancel Then
                    'Do Nothing
                End If

            ElseIf Not UpDateAvailable Then
                Try
                    ' When there is nothing newer, the downloaded file is removed so no stale
                    ' version.xml stays behind.
                    File.Delete(My.Application.ApplicationPath + "\version.xml")
                Catch ex As Exception
                End Try

                If SenderRoutine = "ToolStripMenu" Then
                    MsgBox("There are no new updates to download.", MsgBoxStyle.Information, My.Application.MSGBoxTitle)
                End If
            End If
        ElseIf Not ConnectedtoInternet Then
            If SenderRoutine = "ToolStripMenu" Then
                MsgBox("No internet connection found.  Please connect to the internet in order to download updates.", _
                            MsgBoxStyle.Exclamation, "No Internet Connection Found")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a single table whose rows are addressed by position elsewhere: 0 version, 1 setup
    ''' path, 2 URL, 3 application name. Reordering the rows breaks CheckVersionStatus and
    ''' MergeDataSetWithOnlineInfo.
    ''' </summary>
    Public Sub CreateUpdaterDataSet()
        UpdaterDataSet.Reset()
        Dim dt As DataTable = New DataTable()

        Dim VersionNoRow As DataRow = dt.NewRow()
        Dim SetupFilePathRow As DataRow = dt.NewRow()
        Dim URLRow As DataRow = dt.NewRow()
        Dim ApplicationNameRow As DataRow = dt.NewRow()

        Dim dc1 As DataColumn = New DataColumn("Var1", GetType(String))
        Dim dc2 As DataColumn = New DataColumn("Var2", GetType(String))
        Dim IDCol As DataColumn = New DataColumn("ID", GetType(String))

        dt.Columns.Add(dc1)
        dt.Columns.Add(dc2)
        dt.Columns.Add(IDCol)

        VersionNoRow(0) = My.Application.Info.Version.ToString()
        VersionNoRow(1) = "1500000"
        VersionNoRow(2) = 1
        dt.Rows.Add(VersionNoRow)

        SetupFilePathRow(0) = "SetupFileLocation"
        SetupFilePathRow(1) = My.Application.ApplicationPath + SetupFileName
        SetupFilePathRow(2) = 2
        dt.Rows.Add(SetupFilePathRow)

        URLRow(0) = "URL"
        ' This holds whatever URLDownload held before; it is empty until a downloaded file has set
        ' it.
        URLRow(1) = URLDownload
        URLRow(2) = 3
        dt.Rows.Add(URLRow)

        ApplicationNameRow(0) = "ApplicationName"
        ApplicationNameRow(1) = My.Application.Info.AssemblyName
        ApplicationNameRow(2) = 4
        dt.Rows.Add(ApplicationNameRow)

        UpdaterDataSet.Tables.Add(dt)

        LoadVersionInfoIntoTable(My.Application.Info.Version.ToString())
    End Sub

    Public Sub DumpVersionInfo()
        Try
            File.Delete(My.Application.ApplicationPath + "\version.xml")
            ' WriteSchema stores the column definitions, so a later ReadXml with ReadSchema
            ' rebuilds the same table.
            UpdaterDataSet.WriteXml(My.Application.ApplicationPath + "\version.xml", XmlWriteMode.WriteSchema)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub MergeDataSetWithOnlineInfo()
        ' At this point the dataset holds the online file, so only the setup path and URL are
        ' overwritten with local values. The newer version in row 0 is kept when the file is
        ' written back.
        UpdaterDataSet.Tables(0).Rows(1)(1) = My.Application.ApplicationPath + SetupFileName
        UpdaterDataSet.Tables(0).Rows(2)(1) = URLDownload

        Try
            File.Delete(My.Application.ApplicationPath + "\version.xml")
            UpdaterDataSet.WriteXml(My.Application.ApplicationPath + "\version.xml", XmlWriteMode.WriteSchema)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub LoadVersionInfoIntoTable(ByVal VersionString As String)
        ' The version keeps its dots, so each part is compared as a number of its own.
        UpdaterDataSet.Tables(0).Rows(0)(0) = VersionString
        ' New Version throws on a malformed string, and this method has no Catch of its own.
        VersionNoNew = New Version(VersionString)
    End Sub
End Class
