Imports SolreTra.APLT
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The download, classic and multicast, run as a user runs it against the stand-ins: a classic
''' plan ends each row at its licence check (the licence server's stand-in refuses).
''' </summary>
<Collection("app")>
Public Class DownloadTests
    Private ReadOnly f As AppFixture
    Private ReadOnly caf As String = IO.Path.Combine(IO.Path.GetTempPath(), "VAV-7-" & Guid.NewGuid().ToString("N") & ".caf")

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    ''' <summary>Connects in Transfer to Device mode, discovers, selects the row of the MAC and goes on to the plan.</summary>
    Private Function PlanRow(connectionType As RadioButton, mac As Integer, Optional cafXml As String = Nothing) As Func(Of String)
        f.Ui(Sub()
                 f.Main.RabMode_TransferToDevice.Checked = True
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
                 row("CAFfilename") = WriteCaf(caf, cafXml)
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
                             "<property id='3029'><data><unsignedByte>3</unsignedByte></data></property></object>" &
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

    ''' <summary>
    ''' Installs, as a release of the tools does, signed packages (signed with the test's own
    ''' certificate) for a CAF of device version 2: the common and release packages (with the class
    ''' of the field bus object 307) and the device package of MS-VMA1610-0, whose download needs a
    ''' licence. The program then loads them as at its start (switching the multicast download on asks for a restart).
    ''' </summary>
    Private Shared Sub InstallPackages()
        Using written As New Packages()
            written.Add("vma1610", BundleWriter.Directory("",
                BundleWriter.File(".identifier", "*domain=control" & vbLf & "*type=device" & vbLf & "*model=MS-VMA1610-0" & vbLf & "*device-family=65" & vbLf & "*device-version=2"),
                BundleWriter.File(".timestamp", "637000000000000000"), BundleWriter.File(".version", "3.0"), BundleWriter.File(".license", "download = ""APLT"" @ ""3.0"";"),
                BundleWriter.Directory("info", BundleWriter.File(".feature", "device-info"), BundleWriter.File("info.xml",
                    "<DeviceInfo><Device><ModelName>MS-VMA1610-0</ModelName><PortType set='1'>1</PortType><ACSVersion>2</ACSVersion><DMCSVersion>65</DMCSVersion>" &
                    "<ClassWhenRoot set='1'>8</ClassWhenRoot><CanBeRootDevice>true</CanBeRootDevice></Device><TransferToDeviceType>1</TransferToDeviceType><Push><File id='3' strategy='caf-to-archive'/></Push><Pull/></DeviceInfo>"))))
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

    ''' <summary>
    ''' Multicast through a BACnet router: the plan of VAV-7 with its CAF (device version 2, with its
    ''' field bus object; the references name the instance 1007 the list gives it) ends the row at
    ''' the licence check of its device package (the licence server's stand-in refuses).
    ''' </summary>
    <Fact>
    Public Sub MulticastPlanStopsAtTheLicenceCheckOfTheDevicePackage()
        InstallPackages()
        pInitSettings.EnableMulticastDownload = True
        Try
            f.Ui(Sub() ConnectionTests.SetStandInRouter(f))
            Dim rowState = PlanRow(f.Main.rabBACnetRouter, 7, Packages.Caf("2", "2.1").Replace("FEC2611", "MS-VMA1610-0").Replace("<string>8-1", "<string>8-1007").Replace("</objects>",
                "<object ref='8-1/307_1' classid='307' objectid='1'><property id='60050'><data><string>8-1007/307_1</string></data></property></object></objects>"))
            Assert.True(f.WaitFor(Function() ModMain.p_ProcessStep = 6, 120), rowState())
            Assert.StartsWith("-1|", rowState())
            Assert.Contains("|LICENSE REQUIREMENT MISS", rowState())
        Finally
            f.BackToStart()
            pInitSettings.EnableMulticastDownload = False
            IO.File.Delete(caf)
        End Try
    End Sub
End Class
