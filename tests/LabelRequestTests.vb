''' <summary>
''' Label requests as a calling program makes them. No unlock key exists here, so every request
''' on good input must stop at the licence check.
''' </summary>
Public Class LabelRequestTests

    ''' <summary>
    ''' A non-blank user ID gets past the first check, so requests made with this service go on to
    ''' the later checks.
    ''' </summary>
    Friend Shared Function NewService() As USPSDeliveryConfirmationService
        Dim Service As New USPSDeliveryConfirmationService
        Service.USPSUserID = "TESTUSER"
        Return Service
    End Function

    ''' <summary>
    ''' Only names, five-digit ZIPs, e-mail addresses, weight and image type are set; the tests
    ''' expect this sparse shipment to pass every check before the licence check.
    ''' </summary>
    Friend Shared Function NewShipment() As USPSShippingTransaction
        Dim Shipment As New USPSShippingTransaction
        Shipment.ShipFromAddressInformation.Name = "John Smith"
        Shipment.ShipFromAddressInformation.Zip5 = "20260"
        Shipment.ConsigneeAddressInformation.Name = "Joe Customer"
        Shipment.ConsigneeAddressInformation.Zip5 = "38119"
        Shipment.SenderEmailAddress = "sender@example.com"
        Shipment.RecipientEmailAddress = "recipient@example.com"
        Shipment.WeightInOunces = 2
        Shipment.LabelImageType = USPSDeliveryConfirmationService.ImageTypes.TIFF
        Return Shipment
    End Function

    ''' <summary>
    ''' A failure is expected to leave empty strings, not Nothing, in the tracking number and both
    ''' XML documents, and no label image.
    ''' </summary>
    Friend Shared Sub AssertFailed(ByVal Response As USPSLabelResponse, ByVal ErrorMessage As String)
        Assert.False(Response.TransactionSuccessful)
        Assert.Equal(ErrorMessage, Response.TransactionErrorMessage)
        Assert.Equal("", Response.TrackingNumber)
        Assert.Equal("", Response.RequestXMLDoc)
        Assert.Equal("", Response.ResponseXMLDoc)
        Assert.Null(Response.GraphicLabelImageResponse.Image)
    End Sub

    <Fact>
    Public Sub ProductionRequestStopsAtTheLicenceCheck()
        AssertFailed(NewService().DeliveryConfirmationLabelRequest(NewShipment()), "DLL HAS NOT BEEN UNLOCKED")
    End Sub

    <Fact>
    Public Sub CertifyRequestStopsAtTheLicenceCheck()
        AssertFailed(NewService().DeliveryConfirmationCertifyLabelRequest(NewShipment()), "DLL HAS NOT BEEN UNLOCKED")
    End Sub

    ''' <summary>
    ''' The predefined test requests take no shipment from the caller, yet they too stop at the
    ''' licence check.
    ''' </summary>
    <Fact>
    Public Sub FirstTestRequestStopsAtTheLicenceCheck()
        AssertFailed(NewService().PreDefinedDeliveryConfirmationTestRequest1(), "DLL HAS NOT BEEN UNLOCKED")
    End Sub

    <Fact>
    Public Sub SecondTestRequestStopsAtTheLicenceCheck()
        AssertFailed(NewService().PreDefinedDeliveryConfirmationTestRequest2(), "DLL HAS NOT BEEN UNLOCKED")
    End Sub

    ''' <summary>
    ''' Each step repairs one fault to expose the next, so the checks run in this order: user ID,
    ''' shipment object, sender e-mail, recipient e-mail, licence.
    ''' </summary>
    <Fact>
    Public Sub RequestErrorsComeInTheirOrder()
        Dim Service As New USPSDeliveryConfirmationService
        Dim Shipment As USPSShippingTransaction = NewShipment()

        ' Spaces alone count as no user ID, and this error wins even though the shipment is
        ' Nothing as well.
        Service.USPSUserID = "   "
        AssertFailed(Service.DeliveryConfirmationLabelRequest(Nothing), "INVALID USPS USER ID IN LICENSE OBJECT")

        Service.USPSUserID = "TESTUSER"
        AssertFailed(Service.DeliveryConfirmationLabelRequest(Nothing), "INVALID USPS SHIPPING TRANSACTION OBJECT")

        Shipment.SenderEmailAddress = "sender@"
        ' Both addresses are bad, but only the sender error comes back, since the first failed
        ' check ends the request.
        Shipment.RecipientEmailAddress = "recipient"
        AssertFailed(Service.DeliveryConfirmationLabelRequest(Shipment), "INVALID SENDER EMAIL ADDRESS")

        Shipment.SenderEmailAddress = "sender@example.com"
        AssertFailed(Service.DeliveryConfirmationLabelRequest(Shipment), "INVALID RECIPIENT EMAIL ADDRESS")

        ' An empty recipient address is accepted, while a malformed one is refused.
        Shipment.RecipientEmailAddress = ""
        AssertFailed(Service.DeliveryConfirmationLabelRequest(Shipment), "DLL HAS NOT BEEN UNLOCKED")
    End Sub

    <Fact>
    Public Sub RequestSplitsNineDigitZipsOnTheCallersShipment()
        Dim Shipment As USPSShippingTransaction = NewShipment()
        Shipment.ConsigneeAddressInformation.Zip5 = "381195718"
        ' The setter trims this to "20260-0004", which matches the ZIP+4 form and splits into
        ' "20260" and "0004"; the split stays on the caller's shipment even though the request
        ' fails.
        Shipment.ShipFromAddressInformation.Zip5 = " 20260-0004 "

        NewService().DeliveryConfirmationLabelRequest(Shipment)

        Assert.Equal("38119", Shipment.ConsigneeAddressInformation.Zip5)
        Assert.Equal("5718", Shipment.ConsigneeAddressInformation.Zip4)
        Assert.Equal("20260", Shipment.ShipFromAddressInformation.Zip5)
        Assert.Equal("0004", Shipment.ShipFromAddressInformation.Zip4)
    End Sub

End Class
