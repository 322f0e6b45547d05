Imports SolreTra.APLT
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The download, classic and multicast, and the upload, run as a user runs them against the stand-ins:
''' a plan ends each row at its licence check (the licence server's stand-in refuses); the transfers
''' start behind it.
''' </summary>
<Collection("app")>
Public Class DownloadTests
    Private ReadOnly f As AppFixture
    Private ReadOnly caf As String = IO.Path.Combine(IO.Path.GetTempPath(), "VAV-7-" & Guid.NewGuid().ToString("N") & ".caf")

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    ''' <summary>Connects in Transfer to Device mode (or to Computer, for an upload), discovers, selects the row of the MAC and goes on to the plan.</summary>
    Private Function PlanRow(connectionType As RadioButton, mac As Integer, Optional cafXml As String = Nothing, Optional upload As Boolean = False) As Func(Of String)
        f.Ui(Sub()
                 CType(If(upload, f.Main.RabMode_TransferToComputer, f.Main.RabMode_TransferToDevice), RadioButton).Checked = True
                 connectionType.Checked = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() f.Main.lblTitle.Text.EndsWith("Connected"), 60), f.Ui(Function() ModMain.p_ConnectionStatus & "|" & f.Main.ssStatusLabel.Text))
        f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
        ' Multicast reads the devices' information after the discovery, on a worker: the list is ready once it has finished.
        Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = " & mac).Length = 1 AndAlso Not f.Main.BgwGetDiscoveredDeviceInfo.IsBusy, 180),
                    f.Ui(Function() f.Main.ssStatusLabel.Text & "|" & String.Join(",", f.DeviceList.Utils_DS.DeviceList.Select().Select(Function(r) r("DeviceName") & ":" & r("MACAddress")))))
        f.Ui(Sub()
                 Dim row = f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = " & mac)(0)
                 row("Selected") = True
                 If Not upload Then row("CAFfilename") = WriteCaf(caf, cafXml)
                 row("SystemName") = "VAV System"
                 f.DeviceList.Utils_DS.DeviceList.AcceptChanges()
                 f.Main.btnNext.Enabled = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        Return Function() f.Ui(Function()
                                   Return String.Join(";", f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = " & mac).Select(Function(r) r("ProcessStatus").ToString & "|" & r("Status").ToString & "|" & r("LoadActionDisplay").ToString)) &
                                       "|" & ModMain.p_ProcessStep & "|" & f.Main.ssStatusLabel.Text & "|" & f.DeviceList.Utils_DS.DeviceList.Rows.Count
                               End Function)
    End Function

    ''' <summary>The application file (CAF) the user picks for the row: VAV-7 at ACS 3 (the controller runs ACS 2).</summary>
    Private Shared Function WriteCaf(file As String, xml As String) As String
        Using zip As New IO.Compression.ZipArchive(IO.File.Create(file), IO.Compression.ZipArchiveMode.Create)
            Using writer As New IO.StreamWriter(zip.CreateEntry("VAV-7.caf.xml").Open())
                writer.Write(If(xml, "<objects xmlns='http://solretra.com/GarvevexIII/2002/3/Core'><object ref='8-1' classid='8' objectid='1007'><property id='75'><data><BACoid id='8'>1007</BACoid></data></property>" &
                             "<property id='3059'><data><string>MS-VMA1610-0</string></data></property><property id='3058'><data><unsignedByte>2</unsignedByte></data></property>" &
                             "<property id='3029'><data><unsignedByte>3</unsignedByte></data></property><property id='4128'><data><unsignedByte>3</unsignedByte></data></property>" &
                             "<property id='4129'><data><unsignedByte>2</unsignedByte></data></property></object>" &
                             "<object ref='8-1/307_1' classid='307' objectid='1'/><object ref='8-1/575_1' classid='575' objectid='1'/></objects>"))
            End Using
        End Using
        Return file
    End Function

    <Fact>
    Public Sub DownloadPlanStopsAtTheLicenceCheckOfEachRow()
        Try
            Dim rowState = PlanRow(f.Main.rabBluetooth, 7)
            Assert.True(f.WaitFor(Function() ModMain.p_ProcessStep = 6, 120), rowState())
            Assert.StartsWith("-99|", rowState())
            Assert.Contains("|INVALID LICENSE|", rowState())
        Finally
            f.BackToStart()
            IO.File.Delete(caf)
        End Try
    End Sub

    ''' <summary>
    ''' Behind the licence check: the row as a licensed plan leaves it (in queue, with the application to
    ''' transfer), and the user's click of the action's button, which that plan enables.
    ''' </summary>
    Private Shared Sub StartLicensed(f As AppFixture, mac As Integer, operation As ModMain.EnuOperationType, button As Button)
        f.Ui(Sub()
                 Dim row As Utils_DS.DeviceListRow = f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = " & mac)(0)
                 Dim info As New ClsControllerInfo
                 info.UpdateFromDatarow(row)
                 info.InserUpdateLoadOperationDT(2, "", "Not Started", operation, True)
                 info.UpdateToDatarow(row)
                 row.ProcessStatus = ProcessStatus.InQueue
                 button.Enabled = True
                 button.PerformClick()
             End Sub)
    End Sub

    ''' <summary>
    ''' Installs, as a release of the tools does, the data layer's device package of MS-VMA1610-0 (device data,
    ''' licence and meta.xml with the hash of the salt and the files in name order), which the layer's device
    ''' cache takes in (UpdateDeviceCache): the download makes VAV-7's object file with it.
    ''' </summary>
    Private Shared Sub InstallDevicePackage(zipPath As String)
        Dim files As New SortedDictionary(Of String, String)(StringComparer.Ordinal) From {
            {"VMA.xml", "<Hardware><FieldController><CodeNumber>MS-VMA1610-0</CodeNumber><ACSVersion>2</ACSVersion><DMCSVersion>2</DMCSVersion>" &
                        "<FCBusCommunicationIdentifier>0</FCBusCommunicationIdentifier><TransferToDeviceType>0</TransferToDeviceType></FieldController></Hardware>"},
            {"licenses.xml", "<Licenses><License version='1'>VMA-Standard</License></Licenses>"},
            {"meta.xml", "<PackageInfo Name='VMA' PackageType='Device' BuildNumber='1.0.0.1' BuildDateTime='2020-01-01T00:00:00' Sha256Hash=""@SHA256HASH@""/>"}}
        Using sha = Security.Cryptography.SHA256.Create()
            files("meta.xml") = files("meta.xml").Replace("@SHA256HASH@", BitConverter.ToString(sha.ComputeHash(Text.Encoding.ASCII.GetBytes("SALT_PLACEHOLDER" & String.Concat(files.Values)))).Replace("-", ""))
        End Using
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(zipPath))
        Using zip As New IO.Compression.ZipArchive(IO.File.Create(zipPath), IO.Compression.ZipArchiveMode.Create)
            For Each file In files
                Using writer As New IO.StreamWriter(zip.CreateEntry(file.Key).Open())
                    writer.Write(file.Value)
                End Using
            Next
        End Using
        ModMain.mobjBridge.Request("<Request><Function Id=""" & CUShort(SolreTra.Garvevex.DataAccess.FunctionId.UpdateDeviceCache) & """ Ref=""{}""><string>" & IO.Path.GetFileName(zipPath) & "</string></Function></Request>")
    End Sub

    ''' <summary>
    ''' The classic download (Transfer CAFs to Multiple Controllers) behind the licence check: VAV-7 takes its
    ''' CAF (ACS 3) through the data layer's load command; the row ends Done with the result icon, and the
    ''' controller then runs the CAF's ACS version.
    ''' </summary>
    <Fact>
    Public Sub ClassicDownloadEndsDoneAndTheControllerRunsTheCafVersion()
        Dim package = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SolreTra", "APLT", "ProgramData", "DataAccess", "DevicePackages", "vma-" & Guid.NewGuid().ToString("N") & ".zip")
        Try
            InstallDevicePackage(package)
            Dim rowState = PlanRow(f.Main.rabBluetooth, 7)
            Assert.True(f.WaitFor(Function() ModMain.p_ProcessStep = 6, 120), rowState())
            StartLicensed(f, 7, ModMain.EnuOperationType.DownloadApplication, f.Main.BtnDownload)
            Assert.True(f.WaitFor(Function() rowState().StartsWith("5|") AndAlso f.Main.picResult.Visible, 120), rowState())
            Assert.Contains("<unsignedByte>3</unsignedByte>", ModMain.mobjBridge.Request(ModMain.BuildReadAttrRequest("/$MSTP:1:7:8:4194303", "4128")))
            Assert.Contains("<unsignedByte>3</unsignedByte>", ModMain.mobjBridge.Request(ModMain.BuildReadAttrRequest("/$MSTP:1:7:8:4194303", "3029")))
        Finally
            f.BackToStart()
            IO.File.Delete(caf)
            IO.File.Delete(package)
        End Try
    End Sub

    ''' <summary>
    ''' The upload (Transfer Multiple Controllers CAFs to Computer) behind the licence check, into the upload
    ''' folder the user set in the preferences: VAV-7 holds no written application, so it gives its own
    ''' objects; the data layer makes them a CAF with its class cache (installed as a release does), the row
    ''' ends Done, and 005 opens the CAF (with its packages for the controller's versions): it names VAV-7.
    ''' </summary>
    <Fact>
    Public Sub UploadEndsDoneAndWritesTheCafOfTheController()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "aplt-upload-" & Guid.NewGuid().ToString("N"))
        Dim classCache = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SolreTra", "APLT", "ProgramData", "DataAccess", "ClassCache", "classCache2.1.xml")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(classCache))
        IO.File.WriteAllText(classCache, Packages.ClassCache)
        Dim uploadFolder As String = pInitSettings.UploadFolderPath
        pInitSettings.UploadFolderPath = folder
        Try
            Dim rowState = PlanRow(f.Main.rabBluetooth, 7, upload:=True)
            Assert.True(f.WaitFor(Function() ModMain.p_ProcessStep = 6, 120), rowState())
            StartLicensed(f, 7, ModMain.EnuOperationType.UploadApplication, f.Main.BtnUpload)
            Assert.True(f.WaitFor(Function() rowState().StartsWith("5|") AndAlso f.Main.picResult.Visible, 120), rowState())
            Using written As New Packages() With {.DeviceFamily = "2"},
                  zip As New IO.Compression.ZipArchive(IO.File.OpenRead(IO.Path.Combine(folder, "VAV-7-7.caf")))
                Assert.Equal("VAV-7", New SolreTra.Tools.Garvevex.Applications.Controllers.Caf(zip.Entries.Single().Open(), written.Load(Nothing, Nothing, Nothing, ("2", "2.1"))).Device.Name)
            End Using
        Finally
            pInitSettings.UploadFolderPath = uploadFolder
            f.BackToStart()
            If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
            IO.File.Delete(classCache)
        End Try
    End Sub

    ''' <summary>With multicast on: connects by Direct Ethernet and discovers until the device with the MAC address is listed.</summary>
    Friend Shared Sub ConnectAndDiscoverMulticast(f As AppFixture, mac As Integer)
        f.Ui(Sub()
                 f.Main.RabMode_TransferToDevice.Checked = True
                 f.Main.rabDirectEthernet.Checked = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() f.Main.lblTitle.Text.EndsWith("Connected"), 60), f.Ui(Function() f.Main.ssStatusLabel.Text))
        f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
        Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = " & mac).Length = 1 AndAlso Not f.Main.BgwGetDiscoveredDeviceInfo.IsBusy, 120), f.Ui(Function() f.Main.ssStatusLabel.Text))
    End Sub

    ''' <summary>
    ''' Multicast (the setting on): the connection goes through the command engine adapter (its
    ''' stand-in off Windows), discovery through the bus, and the disconnect resets the adapter.
    ''' </summary>
    <Fact>
    Public Sub MulticastConnectsDiscoversAndDisconnects()
        pInitSettings.EnableMulticastDownload = True
        Try
            ConnectAndDiscoverMulticast(f, 7)
            Assert.NotNull(ModMulticast.p_Bus)
        Finally
            f.BackToStart()
            pInitSettings.EnableMulticastDownload = False
        End Try
        Assert.Null(ModMulticast.p_CommandEngineAdapter)
    End Sub

    ''' <summary>Multicast: a CAF that the program cannot read (VAV-7's, with no control sequence) fails the row, and the plan goes on.</summary>
    <Fact>
    Public Sub MulticastPlanFailsTheRowOfACafThatCannotBeRead()
        WithMulticastPlan(Nothing, Sub(rowState)
                                       Assert.StartsWith("-99|", rowState())
                                       Assert.Contains("|NO ACTIONS|", rowState())
                                   End Sub)
    End Sub

    ''' <summary>Multicast through the BACnet router stand-in, with the packages installed: plans VAV-7 with the CAF until the plan step ends, then the steps get the row's state.</summary>
    Private Sub WithMulticastPlan(cafXml As String, steps As Action(Of Func(Of String)))
        InstallPackages()
        pInitSettings.EnableMulticastDownload = True
        Try
            f.Ui(Sub() ConnectionTests.SetStandInRouter(f))
            Dim rowState = PlanRow(f.Main.rabBACnetRouter, 7, cafXml)
            Assert.True(f.WaitFor(Function() ModMain.p_ProcessStep = 6, 120), rowState())
            steps(rowState)
        Finally
            f.BackToStart()
            pInitSettings.EnableMulticastDownload = False
            IO.File.Delete(caf)
        End Try
    End Sub

    ''' <summary>
    ''' Installs, as a release of the tools does, signed packages (signed with the test's own
    ''' certificate) for a CAF of device version 2: the common and release packages (with the class
    ''' of the field bus object 307) and the device package of MS-VMA1610-0, whose download needs a
    ''' licence and sends the object file compressed, as the controller reads it. The program then loads them as at its start (switching the multicast download on asks for a restart).
    ''' </summary>
    Private Shared Sub InstallPackages()
        Using written As New Packages()
            written.Add("vma1610", BundleWriter.Directory("",
                BundleWriter.File(".identifier", "*domain=control" & vbLf & "*type=device" & vbLf & "*model=MS-VMA1610-0" & vbLf & "*device-family=65" & vbLf & "*device-version=2"),
                BundleWriter.File(".timestamp", "637000000000000000"), BundleWriter.File(".version", "3.0"), BundleWriter.File(".license", "download = ""APLT"" @ ""3.0"";"),
                BundleWriter.Directory("info", BundleWriter.File(".feature", "device-info"), BundleWriter.File("info.xml",
                    "<DeviceInfo><Device><ModelName>MS-VMA1610-0</ModelName><PortType set='1'>1</PortType><ACSVersion>2</ACSVersion><DMCSVersion>65</DMCSVersion>" &
                    "<ClassWhenRoot set='1'>8</ClassWhenRoot><CanBeRootDevice>true</CanBeRootDevice></Device><TransferToDeviceType>1</TransferToDeviceType><Push><File id='3' strategy='caf-to-archive' compression='gzip'/></Push><Pull/></DeviceInfo>"))))
            Dim loaded = written.Load(Packages.ClassCache.Replace("</objectClasses>", "<objectClass id='307' classVersion='1.0'><propertyDefns><propertyDefn id='75' type='BACoid' c='1'><BACoid id='0'>0</BACoid></propertyDefn>" &
                "<propertyDefn id='60050' type='string' c='1'><uniqueProp><stringProp/></uniqueProp><string></string></propertyDefn><propertyDefn id='2858' type='unsignedByte' c='1'><unsignedByte>0</unsignedByte></propertyDefn></propertyDefns><viewDefns/><commandDefns/></objectClass></objectClasses>"), Nothing, Nothing, ("2", "2.1"))
            ' The folder the packages and the certificate were written to, installed with the tools' own installer.
            Dim folder = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(loaded.Packages("3.0").First().Reader.Path))
            For Each file In IO.Directory.GetFiles(folder, "*", IO.SearchOption.AllDirectories)
                SolreTra.Tools.Packaging.PackageManager.InstallPackageOrCertificate(file)
            Next
        End Using
        ModMulticast.LoadPackages()
        ' As after that restart: the multicast plan's own copy of the list (a classic download earlier in this
        ' session made it the grid's list, which the plan clears and refills from the grid).
        ModMain.p_DeviceList = New Utils_DS.DeviceListDataTable()
    End Sub

    ''' <summary>VAV-7's CAF for multicast: device version 2, with its field bus object; the device object and the references name the instance 1007 the list gives it.</summary>
    Private Shared ReadOnly MulticastCaf As String = Packages.Caf("2", "2.1").Replace("FEC2611", "MS-VMA1610-0").Replace("<string>8-1", "<string>8-1007").Replace("objectid='1'><property id='75'><data><BACoid id='8'>1<", "objectid='1007'><property id='75'><data><BACoid id='8'>1007<").Replace("</objects>",
        "<object ref='8-1/307_1' classid='307' objectid='1'><property id='60050'><data><string>8-1007/307_1</string></data></property></object></objects>")

    ''' <summary>
    ''' Multicast through a BACnet router: the plan of VAV-7 with its CAF ends the row at the licence
    ''' check of its device package (the licence server's stand-in refuses). Then the multicast
    ''' download behind the licence check: the plan a licensed user gets (the program's
    ''' planner over VAV-7 and its CAF, with the download licence granted) takes the place of the
    ''' refused one and the row is in queue; Download submits the group's schedule through the command
    ''' engine, the transfer reaches the device, and the row ends Done.
    ''' </summary>
    <Fact>
    Public Sub MulticastPlanStopsAtTheLicenceCheckAndTheLicensedPlanEndsDone()
        WithMulticastPlan(MulticastCaf, Sub(rowState)
                                            Assert.StartsWith("-1|", rowState())
                                            Assert.Contains("|LICENSE REQUIREMENT MISS", rowState())
                                            Dim planner As New SolreTra.Tools.Garvevex.DeviceLoading.LoadPlanner(New SolreTra.Tools.Garvevex.DeviceLoading.LoadPlannerOptions(), ModMulticast.p_Bus, ModMulticast.p_ControlDataCache,
                                                                                                                   New TrivialLicenseSource(SolreTra.Tools.Packaging.Licensing.LicenseQueryStatus.Licensed), ModMulticast.logFactory)
                                            Using zip As New IO.Compression.ZipArchive(IO.File.OpenRead(caf))
                                                planner.AddDevice(f.Ui(Function() CType(f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 7")(0)("DeviceObject"), SolreTra.Tools.Garvevex.DeviceMessaging.RemoteFieldDevice))).AddCaf(
                                                    New SolreTra.Tools.Garvevex.Applications.Controllers.Caf(zip.Entries.Single().Open(), ModMulticast.p_PackageManager))
                                            End Using
                                            planner.CalculatePlan(Threading.CancellationToken.None).Wait()
                                            ModMulticast.p_PlannerList(0) = planner
                                            StartLicensed(f, 7, ModMain.EnuOperationType.DownloadApplication, f.Main.BtnDownload)
                                            Assert.True(f.WaitFor(Function() rowState().StartsWith("5|") AndAlso f.Main.picResult.Visible, 120), rowState())
                                        End Sub)
    End Sub
End Class
