''' <summary>
''' Asks for one delivery-confirmation label and prints it, as a calling program does.
''' Arguments: the postal web-tools user ID and, optionally, a purchased unlock key.
''' </summary>
Module Program

    Sub Main(ByVal Arguments As String())

        ' The user ID is required and the unlock key is optional. With no arguments only the usage
        ' line is printed, and Main returns before any service is made.
        If Arguments.Length < 1 Then
            Console.WriteLine("Usage: USPSDeliveryConfirmationTool.Example.exe USPSUserID [UnlockKey]")
            Return
        End If

        Dim Service As New USPSDeliveryConfirmationService
        Service.USPSUserID = Arguments(0)
        ' The unlock is tried only when a second argument is given; without it the request below
        ' runs in whatever licence state the service already has.
        If Arguments.Length > 1 Then
            Console.WriteLine("UnlockComponent: " & Service.UnlockComponent(Arguments(1)))
        End If

        Console.WriteLine("Version: " & Service.Version)
        Console.WriteLine("IsUnlocked: " & Service.IsUnlocked)
        Console.WriteLine("Printers: " & String.Join(", ", Service.GetListOfAvailablePrinters()))

        Dim Shipment As New USPSShippingTransaction
        Shipment.ShipFromAddressInformation.Name = "John Smith"
        Shipment.ShipFromAddressInformation.StreetAddress = "475 L'Enfant Plaza, SW"
        Shipment.ShipFromAddressInformation.City = "Washington"
        Shipment.ShipFromAddressInformation.State = "DC"
        Shipment.ShipFromAddressInformation.Zip5 = "20260"
        Shipment.ConsigneeAddressInformation.Name = "Joe Customer"
        Shipment.ConsigneeAddressInformation.StreetAddress = "6060 PRIMACY PKWY"
        Shipment.ConsigneeAddressInformation.City = "MEMPHIS"
        Shipment.ConsigneeAddressInformation.State = "TN"
        ' A ZIP+4 written in Zip5 is allowed: as the tests show, the request splits "38119-5718"
        ' into Zip5 "38119" and Zip4 "5718".
        Shipment.ConsigneeAddressInformation.Zip5 = "38119-5718"
        Shipment.WeightInOunces = 2
        Shipment.Service = USPSShippingTransaction.Services.Priority
        Shipment.LabelImageType = USPSDeliveryConfirmationService.ImageTypes.TIFF

        Dim Response As USPSLabelResponse = Service.DeliveryConfirmationLabelRequest(Shipment)
        Console.WriteLine("TransactionSuccessful: " & Response.TransactionSuccessful)
        Console.WriteLine("TransactionErrorMessage: " & Response.TransactionErrorMessage)
        Console.WriteLine("TrackingNumber: " & Response.TrackingNumber)

        ' A failed request, such as one stopped at the licence check, leaves Image as Nothing, so
        ' printing is tried only when a label came back.
        If Not IsNothing(Response.GraphicLabelImageResponse.Image) Then
            Dim ErrorMessage As String = ""
            ' ErrorMessage is passed by reference and read after the call has set it, since the
            ' operands of & are evaluated left to right.
            Console.WriteLine("PrintGraphicLabelImage: " & Service.PrintGraphicLabelImage(Response, ErrorMessage) & " " & ErrorMessage)
        End If

    End Sub

End Module
