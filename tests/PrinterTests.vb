''' <summary>
''' Needs the printer stand-in, stubs/printers.sh, with its queues LabelPrinter and OfficePrinter.
''' </summary>
Public Class PrinterTests

    <Fact>
    Public Sub InstalledPrintersHoldTheStandInQueues()
        Dim Printers As String() = New USPSDeliveryConfirmationService().GetListOfAvailablePrinters()

        ' Only membership is checked, so other installed printers do not fail the test.
        Assert.Contains("LabelPrinter", Printers)
        Assert.Contains("OfficePrinter", Printers)
    End Sub

    <Fact>
    Public Sub AssignCheckAndUnassignThePrinter()
        Dim Service As New USPSDeliveryConfirmationService

        Service.AssignPrinter("LabelPrinter")
        Assert.True(Service.IsAssignedPrinterValid)
        Assert.True(Service.IsPrinterAssigned)

        ' An unknown name is still stored; its validity is judged against the installed printers
        ' when asked, not on assignment.
        Service.AssignPrinter("NoSuchPrinter")
        Assert.False(Service.IsAssignedPrinterValid)
        Assert.Equal("NoSuchPrinter", Service.GetAssignedPrinterName)

        Service.UnAssignPrinter()
        Assert.False(Service.IsPrinterAssigned)
        Service.AssignPrinter(Nothing)
        ' Nothing comes back as "", the value that means no printer is assigned.
        Assert.Equal("", Service.GetAssignedPrinterName)
    End Sub

    <Fact>
    Public Sub PrintingStopsAtTheFirstFailure()
        Dim Service As USPSDeliveryConfirmationService = LabelRequestTests.NewService()
        Dim Response As USPSLabelResponse = Service.DeliveryConfirmationLabelRequest(LabelRequestTests.NewShipment())
        Dim ErrorMessage As String = ""

        ' PrintLabel checks for an image first, then the assigned printer, then the licence, and
        ' reports only the first failure.
        Assert.False(Service.PrintGraphicLabelImage(Response, ErrorMessage))
        Assert.Equal("NO GRAPHIC LABEL IMAGE TO PRINT", ErrorMessage)

        ' A blank bitmap placed straight into the response gets past the image check; its size
        ' does not matter.
        Response._graphicImage.Image = New System.Drawing.Bitmap(20, 10)
        Service.AssignPrinter("NoSuchPrinter")
        Assert.False(Service.PrintGraphicLabelImage(Response, ErrorMessage))
        Assert.Equal("ASSIGNED PRINTER IS NOT VALID", ErrorMessage)

        Service.AssignPrinter("LabelPrinter")
        ' With an image and an installed printer only the licence check is left, so nothing
        ' reaches the printer.
        Assert.False(Service.PrintGraphicLabelImage(Response, ErrorMessage))
        Assert.Equal("DLL HAS NOT BEEN UNLOCKED", ErrorMessage)
    End Sub

End Class
