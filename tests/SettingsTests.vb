''' <summary>
''' Checks settings that outlive a single call: refused unlock keys leave the component locked,
''' ConnectionTimeout keeps to 5 through 100 seconds, proxy settings made on one service show on
''' another, and Version reports the library's assembly version. The timeout and proxy values sit in
''' shared module fields, so these tests change what every service in the run sees.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub WrongKeysAreRefusedAndTheComponentStaysLocked()
        Dim Service As USPSDeliveryConfirmationService = LabelRequestTests.NewService()

        Assert.False(Service.UnlockComponent(Nothing))
        Assert.False(Service.UnlockComponent(""))
        Assert.False(Service.UnlockComponent(New String("Z"c, 56)))
        Assert.False(Service.UnlockComponent(New String("0"c, 56)))
        Assert.False(Service.IsUnlocked)

        LabelRequestTests.AssertFailed(Service.DeliveryConfirmationLabelRequest(LabelRequestTests.NewShipment()), "DLL HAS NOT BEEN UNLOCKED")
    End Sub

    <Fact>
    Public Sub ConnectionTimeoutTakesFiveToHundredSeconds()
        Dim Service As New USPSDeliveryConfirmationService

        Service.ConnectionTimeout = 5
        Service.ConnectionTimeout = 4
        ' An out-of-range value leaves the timeout at the nearest allowed bound: after 4 it reads
        ' 5, and after 101 it reads 100.
        Assert.Equal(5, Service.ConnectionTimeout)
        Service.ConnectionTimeout = 100
        Service.ConnectionTimeout = 101
        ' A new service reads the shared field, which holds milliseconds, so 100 seconds here is
        ' 100000 in UspsUtilities.
        Assert.Equal(100, New USPSDeliveryConfirmationService().ConnectionTimeout)
    End Sub

    <Fact>
    Public Sub ProxySettingsAreSharedByEveryService()
        Dim Service As New USPSDeliveryConfirmationService
        Service.ProxyEnabled = True
        Service.ProxyAddress = "localhost"
        Service.ProxyPort = 3128

        Dim OtherService As New USPSDeliveryConfirmationService
        Assert.True(OtherService.ProxyEnabled)
        Assert.Equal("localhost", OtherService.ProxyAddress)
        Assert.Equal(3128, OtherService.ProxyPort)
        ' Switched off again because the setting is shared and would send every later request
        ' through the proxy.
        OtherService.ProxyEnabled = False
    End Sub

    <Fact>
    Public Sub VersionIsTheLibrarysAssemblyVersion()
        Assert.Equal(GetType(USPSDeliveryConfirmationService).Assembly.GetName().Version.ToString(), New USPSDeliveryConfirmationService().Version)
    End Sub

End Class
