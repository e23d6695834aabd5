Partial Public Class Application

    ''' <summary>
    ''' TBL is not used here. Only table 0 is filtered.
    ''' </summary>
    Public Sub ReadXMLIntoDataSet(ByVal DSet As DataSet, ByVal TBL As Integer, FileName As String)
        '   This procedure reads XML into a Dataset that was passed to this procedure.
        DSet.Reset()
        DSet.ReadXml(FileName, XmlReadMode.ReadSchema)
        FilterDataset(DSet, 0)
    End Sub

    ''' <summary>
    ''' Table TBL gets MaxLength 500 on every column, and each DBNull cell becomes "". For example,
    ''' 3 columns by 4 rows checks 12 cells. With zero rows only MaxLength is set.
    ''' </summary>
    Public Sub FilterDataset(ByVal Dset As DataSet, ByVal TBL As Integer)
        '   Remove Null values from XML files Once read into a Dataset.
        Dim Rows As Integer = Dset.Tables(TBL).Rows.Count()
        Dim Columns As Integer = Dset.Tables(TBL).Columns.Count()
        Dim ClmnCount As Integer = 0
        '   The Nested for next loop check each value in the dataset for a null value.
        '   If a null value is found; then it replaces it with a white space.  This seems to work better than a true null value.
        '   I found this to be a bit of a bug when trying to work with a null return.
        For x = 1 To Columns
            Dset.Tables(TBL).Columns(ClmnCount).MaxLength = 500
            Dim Row As Integer = 0
            For i = 1 To Rows
                If TypeName(Dset.Tables(TBL).Rows(Row).Item(ClmnCount)) = "DBNull" Then
                    Dset.Tables(TBL).Rows(Row).Item(ClmnCount) = ""
                End If
                Row = Row + 1
            Next i
            ClmnCount = ClmnCount + 1
        Next x
    End Sub

    Public Sub FirstRun()
        ' Quick help shows only while the saved run count is below 1, which is the first run.
        If My.Settings.NumberofRuns < 1 Then
            Call New QuickHelpWindow().ShowDialog()
        End If
        ' The count is saved at once so that the next start skips quick help.
        My.Settings.NumberofRuns += 1
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Each dataset is reset and given one empty table before the CSV resource is read into table
    ''' index 0. The diacritics tables are named "0" to "3" instead of "Table1".
    ''' </summary>
    Public Sub ReadIPAChartData()
        CreateDataTable(PhonemeDataSet, True)
        CSV.ReadResourceintoDataset(My.Resources.characters, PhonemeDataSet, 0)

        CreateDataTable(IPAChartDataSet, True)
        CSV.ReadResourceintoDataset(My.Resources.Consonants, IPAChartDataSet, 0)

        CreateDataTable(OtherSymbolsDataSet, True)
        CSV.ReadResourceintoDataset(My.Resources.other_symbols, OtherSymbolsDataSet, 0)

        CreateDataTable(ClicksDataSet, True)
        CSV.ReadResourceintoDataset(My.Resources.clicks, ClicksDataSet, 0)

        CreateDataTable(VoiceImplosivesDataSet, True)
        CSV.ReadResourceintoDataset(My.Resources.voiced_implosives, VoiceImplosivesDataSet, 0)

        CreateDataTable(Diacritics1Dataset, True, "0")
        CSV.ReadResourceintoDataset(My.Resources.diacritics1, Diacritics1Dataset, 0)

        CreateDataTable(Diacritics2Dataset, True, "1")
        CSV.ReadResourceintoDataset(My.Resources.diacritics2, Diacritics2Dataset, 0)

        CreateDataTable(Diacritics3Dataset, True, "2")
        CSV.ReadResourceintoDataset(My.Resources.diacritics3, Diacritics3Dataset, 0)

        CreateDataTable(Diacritics4Dataset, True, "3")
        CSV.ReadResourceintoDataset(My.Resources.diacritics4, Diacritics4Dataset, 0)

        CreateDataTable(Tones1DataSet, True)
        CSV.ReadResourceintoDataset(My.Resources.tones, Tones1DataSet, 0)

        CreateDataTable(Tones2DataSet, True)
        CSV.ReadResourceintoDataset(My.Resources.tones2, Tones2DataSet, 0)
    End Sub

    Public Sub CreateDataTable(ByVal DSet As DataSet, ByVal Reset As Boolean, Optional ByVal TableName As String = "Table1")
        If Reset = True Then DSet.Reset()
        Dim Tbl As New DataTable
        Tbl.TableName = TableName
        DSet.Tables.Add(Tbl)
    End Sub

    Public Sub OpenURL(ByVal URL As String)
        ' Backslashes become forward slashes. If Process.Start throws, the URL opens in the
        ' built-in Browser window instead.
        URL = URL.Replace("\", "/")
        Try
            System.Diagnostics.Process.Start(URL)
        Catch ex As Exception
            Dim BrowserWin As New Browser
            BrowserWin.Show()
            BrowserWin.PALBrowser.Navigate(URL)
        End Try
    End Sub

    ''' <summary>
    ''' The hook is removed before SendKeys so the keystrokes sent here are not picked up by the
    ''' hook. It is restarted, and the flag reset, even when character is Nothing.
    ''' </summary>
    Public Sub ChangeCharacterMouseClick(ByVal character As String)
        KeyBoardHookClass.UnHook()             ' This unhooks the keyboard from the sendkeys.
        ActiveWindow.ActivateApplication()     ' This Reactivates the previous foreground window.
        If character IsNot Nothing Then
            My.Computer.Keyboard.SendKeys(character, True)
        End If
        KeyBoardHookClass.StartHook()          ' The user_keyBoardNarrator procedure is no longer fired by the internal input queue.
        IPACharSentViaUserClick = False     'Reset Userclick for the next loop
    End Sub

    Private Sub Application_Exit(sender As Object, e As System.Windows.ExitEventArgs) Handles Me.Exit
        ' Disposing the tray icon on exit removes it from the notification area.
        MainWin.notifyicon1.Dispose()
    End Sub
End Class
