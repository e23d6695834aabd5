' The updater's form opens on the display that .ci/run gives (xvfb-run).
Public Class UpdaterFormTests

    <Fact>
    Public Sub DownloadsTheSetupThatVersionXmlNamesAndCleansUp()
        ' Each test uses a fresh, randomly named temp folder, so files left by other runs cannot
        ' affect the asserts.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Directory.CreateDirectory(Path.Combine(folder, "site"))
        File.WriteAllText(Path.Combine(folder, "site", "ITASetup.exe"), "the new setup")
        ' Binding to port 0 lets the system pick a free loopback port; the listener is stopped at
        ' once so the test site can take that port.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim site As New WebSite.WebSite(port, Path.Combine(folder, "site"))
        site.Start()

        ' version.xml as the assistant's Updater writes it beside the updater.
        Dim table As New DataTable("Table1")
        table.Columns.Add("Var1")
        table.Columns.Add("Var2")
        table.Columns.Add("ID")
        table.Rows.Add("1.0.0.1", "13", "1")
        ' SetupFileLocation is where the download lands, overwriting nothing yet since only site/
        ' holds the setup.
        table.Rows.Add("SetupFileLocation", Path.Combine(folder, "ITASetup.exe"), "2")
        table.Rows.Add("URL", "http://127.0.0.1:" & port & "/ITASetup.exe", "3")
        table.Rows.Add("ApplicationName", "IPA Typing Assistant", "4")
        Dim versionFile As New DataSet
        versionFile.Tables.Add(table)
        ' WriteSchema stores the column layout with the rows, so the updater can read the table
        ' back as written.
        versionFile.WriteXml(Path.Combine(folder, "version.xml"), XmlWriteMode.WriteSchema)

        ' RetrieveApplicationInformation must run first because DownloaderThreadSub takes the URL
        ' and target path from what it read; calling the download directly keeps it on the test
        ' thread, so the next assert sees the finished file.
        Using form As New WindowsApplication1.UpdaterForm
            form.StartUpPath = folder
            form.RetrieveApplicationInformation()
            form.DownloaderThreadSub()
            Assert.Equal("the new setup", File.ReadAllText(Path.Combine(folder, "ITASetup.exe")))
            form.Cleanup()
            Assert.False(File.Exists(Path.Combine(folder, "version.xml")))
        End Using
        site.Stop()
    End Sub

    <Fact>
    Public Sub FormIsMadeFromTheExeAloneInAFolder()
        ' The assistant's Updater copies UpdaterApplication2.exe alone into its program folder.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim exe As String = Path.Combine(folder, "UpdaterApplication2.exe")
        File.Copy(GetType(WindowsApplication1.UpdaterForm).Assembly.Location, exe)
        ' The new domain probes for private assemblies only under the lone folder, so creating the
        ' form there shows the exe needs no neighbours.
        Dim domain As AppDomain = AppDomain.CreateDomain("alone", Nothing, New AppDomainSetup With {.ApplicationBase = folder})
        Try
            CType(domain.CreateInstanceFromAndUnwrap(exe, "WindowsApplication1.UpdaterForm"), IDisposable).Dispose()
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

End Class
