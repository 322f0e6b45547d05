Imports SolreTra.APLT
Imports Xunit

''' <summary>
''' Step 2 of a multicast transfer to device: the instance numbers the user changed are written to
''' the controllers, and the grid is refreshed from a new discovery.
''' </summary>
<Collection("app")>
Public Class UpdateTests
    Private ReadOnly f As AppFixture

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    <Fact>
    Public Sub WritesTheNewInstanceNumberAndRefreshesTheGrid()
        pInitSettings.EnableMulticastDownload = True
        Try
            DownloadTests.ConnectAndDiscoverMulticast(f, 4)
            ' The user selects AHU-1 (a BACnet/IP controller with DHCP on), types its new instance number, turns DHCP off and goes on.
            f.Ui(Sub()
                     Dim r As Utils_DS.DeviceListRow = f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4")(0)
                     r.Selected = True
                     r.InstanceNumber = 1104
                     r.DHCPEnabled = False
                     f.Main.btnNext.Enabled = True
                     f.Main.btnNext.PerformClick()
                 End Sub)
            ' The grid is refreshed from the controllers: AHU-1 answers with its new number, and keeps the user's
            ' selection and DHCP change for the transfer.
            Assert.True(f.WaitFor(Function() f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4 AND Orig_InstNumber = 1104 AND Selected = True AND DHCPEnabled = False AND Orig_DHCPEnabled = True").Length = 1, 120),
                        f.Ui(Function() f.Main.ssStatusLabel.Text & "|" & f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4")(0)("Orig_InstNumber").ToString))
            ' Step 2 goes on reading the controllers of the refreshed rows: its workers end before the step back.
            f.WaitFor(Function() Not (f.Main.bgwGetControllerInfo.IsBusy OrElse f.Main.BgwBuildControllerList.IsBusy OrElse f.Main.BgwCalculatePlan.IsBusy), 60)
        Finally
            f.BackToStart()
            pInitSettings.EnableMulticastDownload = False
        End Try
    End Sub
End Class
