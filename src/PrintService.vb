''' <summary>
''' Lists the installed printers, keeps the assigned label printer and prints graphic labels with
''' System.Drawing.Printing.
''' </summary>
Friend Class PrintService

    Private m_strAssignedPrinter As String

    Sub New()

        m_strAssignedPrinter = ""

    End Sub

    ''' <summary>
    ''' "" when no printer is assigned. Nothing counts as none.
    ''' </summary>
    Friend Property AssignedPrinter() As String
        Get
            Return m_strAssignedPrinter
        End Get
        Set(ByVal Value As String)
            m_strAssignedPrinter = Value
            UspsUtilities.Trim(m_strAssignedPrinter)
        End Set
    End Property

    Friend ReadOnly Property GetAssignedPrinterName() As String
        Get
            Return m_strAssignedPrinter
        End Get
    End Property

    Friend ReadOnly Property IsPrinterAssigned() As Boolean
        Get
            Return m_strAssignedPrinter <> ""
        End Get
    End Property

    ''' <summary>
    ''' Compared with the installed printers, because under Mono setting PrinterSettings.PrinterName
    ''' to a name that is not installed throws.
    ''' </summary>
    Friend ReadOnly Property IsAssignedPrinterValid() As Boolean
        Get
            Return Array.IndexOf(GetAllPrinters(), m_strAssignedPrinter) >= 0
        End Get
    End Property

    Friend Function GetAllPrinters() As String()

        ' Mono's InstalledPrinters does not implement CopyTo.
        Dim strPrinters As New List(Of String)
        For Each strPrinter As String In PrinterSettings.InstalledPrinters
            strPrinters.Add(strPrinter)
        Next
        Return strPrinters.ToArray()

    End Function

    ''' <summary>
    ''' Prints the label on the first page and the receipt, when one was set, on a second, on the
    ''' assigned printer or else on the default one. The first failure sets ErrorMessage and returns
    ''' False.
    ''' </summary>
    Friend Function PrintLabel(ByVal LabelResponse As USPSLabelResponse, ByRef ErrorMessage As String, ByVal COMKey As ComponentUnlocker) As Boolean

        COMKey.VerifyKey()

        If IsNothing(LabelResponse) OrElse IsNothing(LabelResponse.GraphicLabelImageResponse.Image) Then
            ErrorMessage = "NO GRAPHIC LABEL IMAGE TO PRINT"
        ElseIf IsPrinterAssigned AndAlso Not IsAssignedPrinterValid Then
            ErrorMessage = "ASSIGNED PRINTER IS NOT VALID"
        ElseIf Not COMKey.IsDLLUnlocked Then
            ErrorMessage = "DLL HAS NOT BEEN UNLOCKED"
        Else

            Dim oPages As New List(Of System.Drawing.Image)
            Dim intPage As Integer = 0

            oPages.Add(LabelResponse.GraphicLabelImageResponse.Image)
            If LabelResponse.GraphicLabelImageResponse.GraphicReceiptHasBeenSet Then
                oPages.Add(LabelResponse.GraphicLabelImageResponse.Receipt)
            End If

            Try
                Using oDocument As New PrintDocument
                    If IsPrinterAssigned Then
                        oDocument.PrinterSettings.PrinterName = m_strAssignedPrinter
                    End If
                    AddHandler oDocument.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                                        e.Graphics.DrawImage(oPages(intPage), e.MarginBounds.Location)
                                                        intPage += 1
                                                        e.HasMorePages = intPage < oPages.Count
                                                    End Sub
                    oDocument.Print()
                End Using
                Return True
            Catch oEx As Exception
                ErrorMessage = oEx.Message
            End Try

        End If

        Return False

    End Function

End Class
