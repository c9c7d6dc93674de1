''' <summary>
''' Turns a USPSShippingTransaction into a USPS delivery-confirmation request, sends it and maps the
''' reply onto a USPSLabelResponse. RequestLabel runs its checks in a fixed order (license,
''' transaction present, email and address validation, unlock state). Only then does it call
''' BuildXML, UspsUtilities.ProcessXMLRequest, CheckResponseForError and
''' ExtractResponseFromLabelResponseXML. A single TransactionState carries the shared state: the
''' request text in SB, the parsed reply in XMLResponse, and IsError with its message. BuildXML must
''' run before extraction because it fixes the method name the XPath queries are built from. Both
''' checking steps after the call do nothing once IsError is set.
''' </summary>
Class LabelRequester

    ''' <summary>
    ''' Each endpoint ends in XML= so BuildXML can append the request document straight after it.
    ''' The API name in each URL pairs with the root element name BuildXML picks for the same mode:
    ''' DelivConfirmCertifyV3 goes with DelivConfirmCertifyV3.0, and DeliveryConfirmationV3 goes
    ''' with DeliveryConfirmationV3.0.
    ''' </summary>
    Private Const m_ksXML_USPS_CERTIFY_URL As String = "https://secure.shippingapis.com/ShippingAPI.dll?API=DelivConfirmCertifyV3&XML="
    Private Const m_ksXML_USPS_PRODUCTION_URL As String = "https://secure.shippingapis.com/ShippingAPI.dll?API=DeliveryConfirmationV3&XML="
    Private Const m_ksXML_USPS_TEST_URL As String = "http://testing.shippingapis.com/ShippingAPITest.dll?API=DeliveryConfirmationV3&XML="

    ''' <summary>
    ''' Escapes text placed in element content or in the double-quoted USERID attribute, and Nothing
    ''' becomes an empty string. Ampersand is replaced first so the entities added afterwards are
    ''' not escaped again: a&lt;b&amp;c gives a&amp;lt;b&amp;amp;c, whereas replacing &lt; first
    ''' would turn &amp;lt; into &amp;amp;lt;.
    ''' </summary>
    Private Function EscapeXml(ByVal Value As String) As String
        If IsNothing(Value) Then Return ""
        Return Value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    ''' <summary>
    ''' Replaces whatever response object the caller holds with a fresh one. A failed request
    ''' therefore returns constructor defaults (empty tracking number, image type None,
    ''' TransactionSuccessful False) plus only the error message, and any fields filled before the
    ''' failure are discarded.
    ''' </summary>
    Private Sub ErrorResponse(ByVal TheTransaction As TransactionState, ByRef TheLabelResponse As USPSLabelResponse)
        TheLabelResponse = New USPSLabelResponse()
        TheLabelResponse._transactionErrorMessage = TheTransaction.TransactionErrorMessage
    End Sub

    ''' <summary>
    ''' LabelProductionMode is the name of a USPSLabelMode member and selects the endpoint in
    ''' BuildXML. Every path assigns TheLabelResponse before it is used at the end. A failure goes
    ''' through ErrorResponse, and the only way to finish with IsError False is for the extraction
    ''' step to have created the object.
    ''' </summary>
    Friend Function RequestLabel(ByVal TheShippingTransaction As USPSShippingTransaction, ByVal TheAccountLicense As LicenseInfo, ByVal TheCOMKey As ComponentUnlocker, ByVal LabelProductionMode As String) As USPSLabelResponse

        Dim TheLabelResponse As USPSLabelResponse
        Dim LabelTransaction As TransactionState
        Dim MethodName As String

        LabelTransaction = New TransactionState
        ' Filled ByRef by BuildXML and read by the extraction step to form its XPath queries.
        MethodName = ""

        ' Called before any of the checks below, so it runs even for requests that are later
        ' rejected.
        TheCOMKey.VerifyKey()

        '--- Overview. First build the XML. Then Make the call to USPS using the XML, then
        '--- take action based on the response. If the response is a failure set the return
        '--- variables appropriately. If the response is successful, parse the XML and set the 
        '--- return variables appropriately

        '--- Check the license
        If Not TheAccountLicense.Validate(LabelTransaction.TransactionErrorMessage) Then
            ' Validate has already written its error text ByRef into the transaction's message, so
            ' only the flag is set here.
            LabelTransaction.IsError = True
        Else

            '--- Make sure a valid label object was passed
            If IsNothing(TheShippingTransaction) Then

                '--- Label transaction is not valid
                LabelTransaction.TransactionErrorMessage = "INVALID USPS SHIPPING TRANSACTION OBJECT"
                LabelTransaction.IsError = True

            Else

                '--- Check the label to see if it is valid.
                If Not TheShippingTransaction.ValidateEmailAddresses(LabelTransaction.TransactionErrorMessage) Then
                    ' The ValidateEmailAddresses call above also trims stored fields and runs
                    ' CheckAddress on both addresses, so it changes the transaction before
                    ' BuildXML reads it. Its error text lands in the transaction's message ByRef.
                    LabelTransaction.IsError = True
                Else

                    'check if the DLL has been unlocked
                    If Not TheCOMKey.IsDLLUnlocked Then
                        ' The unlock state is checked only after the inputs pass, so an invalid
                        ' license or email is reported in preference to a locked DLL.
                        LabelTransaction.IsError = True
                        LabelTransaction.TransactionErrorMessage = "DLL HAS NOT BEEN UNLOCKED"
                    Else

                        '--- Build the XML for the USPS request
                        BuildXML(TheShippingTransaction, LabelTransaction, LabelProductionMode, MethodName, TheAccountLicense)

                        '--- Execute the USPS Request
                        UspsUtilities.ProcessXMLRequest(LabelTransaction)

                        '--- Check the response for any errors
                        CheckResponseForError(LabelTransaction)

                        '--- If successful convert USPS data to response object
                        ExtractResponseFromLabelResponseXML(LabelTransaction, MethodName, TheLabelResponse, TheShippingTransaction)

                    End If

                End If

            End If
        End If

        If LabelTransaction.IsError Then
            ErrorResponse(LabelTransaction, TheLabelResponse)
        Else
            ' TransactionSuccessful is set only here. Extraction never sets it, so a response
            ' built there is not marked successful until this point.
            TheLabelResponse._transactionSuccessful = True
        End If

        ' The saved request text starts with the endpoint URL that BuildXML appended ahead of the
        ' XML, so RequestXMLDoc holds the URL plus the document, not XML alone. It is recorded on
        ' failures as well.
        TheLabelResponse._requestXml = LabelTransaction.SB.ToString()
        ' The reply document is copied for both outcomes, so a USPS Error reply is still visible
        ' through ResponseXMLDoc.
        TheLabelResponse._responseXml = LabelTransaction.XMLResponse.OuterXml()

        Return TheLabelResponse

    End Function

    ''' <summary>
    ''' Writes the endpoint URL followed by the request document into SB, in a fixed element order.
    ''' It returns through strMethod the method name used for both the request root element and the
    ''' response XPath. User-supplied text goes through EscapeXml, while enum-derived and numeric
    ''' values are written as they are.
    ''' </summary>
    Private Sub BuildXML(ByVal TheShippingTransaction As USPSShippingTransaction, ByVal LabelTransaction As TransactionState, ByRef LabelProductionMode As String, ByRef strMethod As String, ByVal TheAccountLicense As LicenseInfo)

        ' Only the exact strings Certify and Production pick those endpoints. Any other mode
        ' string, including the name of USPSLabelMode.Test, falls through to the test URL.
        If LabelProductionMode = "Certify" Then
            LabelTransaction.SB.Append(m_ksXML_USPS_CERTIFY_URL)
            strMethod = "DelivConfirmCertifyV3.0"
        ElseIf LabelProductionMode = "Production" Then
            LabelTransaction.SB.Append(m_ksXML_USPS_PRODUCTION_URL)
            strMethod = "DeliveryConfirmationV3.0"
        Else
            LabelTransaction.SB.Append(m_ksXML_USPS_TEST_URL)
            strMethod = "DeliveryConfirmationV3.0"
        End If

        ' The root element is the method name plus Request, e.g. <DeliveryConfirmationV3.0Request
        ' USERID=...>. The closing tag at the end is built from the same strMethod, so the two
        ' cannot drift apart.
        LabelTransaction.SB.Append("<" & strMethod & "Request" & " USERID=""" & EscapeXml(TheAccountLicense.USPSUserID) & """>" & vbCrLf)

        '--- VERIFY OPTION
        If TheShippingTransaction.LabelOption = USPSShippingTransaction.LabelOptions.LabelWithCustomerReceipt Then
            ' The option number is mapped explicitly rather than taken from the enum's integer
            ' value: LabelWithCustomerReceipt sends 1, and every other value sends 2.
            LabelTransaction.SB.Append("<Option>1</Option>")
        Else
            LabelTransaction.SB.Append("<Option>2</Option>")
        End If


        '--- Write Each XML Node. Note, you do not have to write new nodes for empty variables.
        '--- You can just opt to not include the element in the XML if no value is entered. 
        '--- I could have done that but decided to just leave them so developers could see the
        '--- format the tag
        LabelTransaction.SB.Append("<ImageParameters />")

        '--- Ship From
        LabelTransaction.SB.Append("<FromName>" & EscapeXml(TheShippingTransaction.ShipFromAddressInformation.Name) & "</FromName>")
        LabelTransaction.SB.Append("<FromFirm>" & EscapeXml(TheShippingTransaction.ShipFromAddressInformation.Company) & "</FromFirm>")
        ' Address1 carries the suite or apartment and Address2 the street, for both sender and
        ' consignee. The extraction step maps ToAddress1 and ToAddress2 back the same way.
        LabelTransaction.SB.Append("<FromAddress1>" & EscapeXml(TheShippingTransaction.ShipFromAddressInformation.SuiteOrApartment) & "</FromAddress1>")
        LabelTransaction.SB.Append("<FromAddress2>" & EscapeXml(TheShippingTransaction.ShipFromAddressInformation.StreetAddress) & "</FromAddress2>")
        LabelTransaction.SB.Append("<FromCity>" & EscapeXml(TheShippingTransaction.ShipFromAddressInformation.City) & "</FromCity>")
        LabelTransaction.SB.Append("<FromState>" & EscapeXml(TheShippingTransaction.ShipFromAddressInformation.State) & "</FromState>")
        LabelTransaction.SB.Append("<FromZip5>" & EscapeXml(TheShippingTransaction.ShipFromAddressInformation.Zip5) & "</FromZip5>")
        LabelTransaction.SB.Append("<FromZip4>" & EscapeXml(TheShippingTransaction.ShipFromAddressInformation.Zip4) & "</FromZip4>")

        '--- Ship To
        LabelTransaction.SB.Append("<ToName>" & EscapeXml(TheShippingTransaction.ConsigneeAddressInformation.Name) & "</ToName>")
        LabelTransaction.SB.Append("<ToFirm>" & EscapeXml(TheShippingTransaction.ConsigneeAddressInformation.Company) & "</ToFirm>")
        LabelTransaction.SB.Append("<ToAddress1>" & EscapeXml(TheShippingTransaction.ConsigneeAddressInformation.SuiteOrApartment) & "</ToAddress1>")
        LabelTransaction.SB.Append("<ToAddress2>" & EscapeXml(TheShippingTransaction.ConsigneeAddressInformation.StreetAddress) & "</ToAddress2>")
        LabelTransaction.SB.Append("<ToCity>" & EscapeXml(TheShippingTransaction.ConsigneeAddressInformation.City) & "</ToCity>")
        LabelTransaction.SB.Append("<ToState>" & EscapeXml(TheShippingTransaction.ConsigneeAddressInformation.State) & "</ToState>")
        LabelTransaction.SB.Append("<ToZip5>" & EscapeXml(TheShippingTransaction.ConsigneeAddressInformation.Zip5) & "</ToZip5>")
        LabelTransaction.SB.Append("<ToZip4>" & EscapeXml(TheShippingTransaction.ConsigneeAddressInformation.Zip4) & "</ToZip4>")

        ' Zero is sent as an empty element, and any other weight is written as a plain integer,
        ' e.g. 2 ounces gives <WeightInOunces>2</WeightInOunces>. The setter never stores
        ' negatives.
        If TheShippingTransaction.WeightInOunces = 0 Then
            LabelTransaction.SB.Append("<WeightInOunces />")
        Else
            LabelTransaction.SB.Append("<WeightInOunces>" & TheShippingTransaction.WeightInOunces & "</WeightInOunces>")
        End If


        '--- First Class, Priority, Parcel Post, Bound Printed Matter, Library Mail, or Media Mail
        If TheShippingTransaction.Service = USPSShippingTransaction.Services.FirstClass Then
            ' Each branch writes a fixed service name. ParcelPost and any value not matched here
            ' fall through to the final Parcel Post branch.
            LabelTransaction.SB.Append("<ServiceType>First Class</ServiceType>")
        ElseIf TheShippingTransaction.Service = USPSShippingTransaction.Services.Priority Then
            LabelTransaction.SB.Append("<ServiceType>Priority</ServiceType>")
        ElseIf TheShippingTransaction.Service = USPSShippingTransaction.Services.BoundPrintedMatter Then
            LabelTransaction.SB.Append("<ServiceType>Bound Printed Matter</ServiceType>")
        ElseIf TheShippingTransaction.Service = USPSShippingTransaction.Services.LibraryMail Then
            LabelTransaction.SB.Append("<ServiceType>Library Mail</ServiceType>")
        ElseIf TheShippingTransaction.Service = USPSShippingTransaction.Services.MediaMail Then
            LabelTransaction.SB.Append("<ServiceType>Media Mail</ServiceType>")
        Else
            '--- Parcel Post
            LabelTransaction.SB.Append("<ServiceType>Parcel Post</ServiceType>")
        End If

        ' This flag, the alternate ZIP, label date, reference number, address service flag and the
        ' four email fields are optional elements written only when set, unlike the address
        ' elements above.
        If TheShippingTransaction.SeperateReceiptPageRequestedFlag Then
            LabelTransaction.SB.Append("<SeparateReceiptPage>TRUE</SeparateReceiptPage>")
        End If

        '--- Alternate Ship from zip code
        If Not TheShippingTransaction.AlternateShipFromZipCode = "" Then
            LabelTransaction.SB.Append("<POZipCode>" & EscapeXml(TheShippingTransaction.AlternateShipFromZipCode) & "</POZipCode>")
        End If

        '--- Label Image Type
        If TheShippingTransaction.LabelImageType = USPSDeliveryConfirmationService.ImageTypes.TIFF Then
            ' TIFF is sent as TIF. Any other value is sent as its enum name, so PDF gives PDF and
            ' the default None gives None.
            LabelTransaction.SB.Append("<ImageType>TIF</ImageType>")
        Else
            LabelTransaction.SB.Append("<ImageType>" & TheShippingTransaction.LabelImageType.ToString & "</ImageType>")
        End If

        '--- Post Date Label
        If TheShippingTransaction.HasPostDateLabelDateBeenEntered Then
            ' FormatLabelDate produces only digits and slashes, so it is appended without
            ' escaping.
            LabelTransaction.SB.Append("<LabelDate>" & TheShippingTransaction.FormatLabelDate & "</LabelDate>")
        End If

        '--- Customer ref no
        If Not TheShippingTransaction.CustomerReferenceNumber = "" Then
            LabelTransaction.SB.Append("<CustomerRefNo>" & EscapeXml(TheShippingTransaction.CustomerReferenceNumber) & "</CustomerRefNo>")
        End If

        If TheShippingTransaction.AddressServiceRequestedFlag Then
            LabelTransaction.SB.Append("<AddressServiceRequested>TRUE</AddressServiceRequested>")
        End If

        If Not TheShippingTransaction.SenderEmailFriendlyName = "" Then
            LabelTransaction.SB.Append("<SenderName>" & EscapeXml(TheShippingTransaction.SenderEmailFriendlyName) & "</SenderName>")
        End If

        If Not TheShippingTransaction.SenderEmailAddress = "" Then
            LabelTransaction.SB.Append("<SenderEMail>" & EscapeXml(TheShippingTransaction.SenderEmailAddress) & "</SenderEMail>")
        End If

        If Not TheShippingTransaction.ReceipientEmailFriendlyName = "" Then
            LabelTransaction.SB.Append("<RecipientName>" & EscapeXml(TheShippingTransaction.ReceipientEmailFriendlyName) & "</RecipientName>")
        End If

        If Not TheShippingTransaction.RecipientEmailAddress = "" Then
            LabelTransaction.SB.Append("<RecipientEMail>" & EscapeXml(TheShippingTransaction.RecipientEmailAddress) & "</RecipientEMail>")
        End If

        LabelTransaction.SB.Append("</" & strMethod & "Request" & ">")

    End Sub

    ''' <summary>
    ''' Runs only when no earlier step set IsError. It then replaces the caller's response with a
    ''' new one and copies each field present in the reply. Any exception inside the Try, such as
    ''' bad base64 or image data, marks the transaction failed, and RequestLabel then discards this
    ''' partly filled object through ErrorResponse.
    ''' </summary>
    Private Sub ExtractResponseFromLabelResponseXML(ByVal LabelTransaction As TransactionState, ByRef xmlLabelResponseMethodName As String, ByRef TheLabelResponse As USPSLabelResponse, ByVal TheShippingTransaction As USPSShippingTransaction)

        If Not LabelTransaction.IsError Then

            '--- We were successful
            TheLabelResponse = New USPSLabelResponse

            Try

                TheLabelResponse._labelImageType = TheShippingTransaction.LabelImageType
                ' The has-been-set flags follow the requested image type alone and are set before
                ' the reply is examined for label data.
                If TheLabelResponse._labelImageType = USPSDeliveryConfirmationService.ImageTypes.PDF Then
                    TheLabelResponse._pdfImage.LabelImageHasBeenSet = True
                ElseIf TheLabelResponse._labelImageType = USPSDeliveryConfirmationService.ImageTypes.TIFF Then
                    TheLabelResponse._graphicImage.LabelImageHasBeenSet = True
                End If


                '--- Grab the delivery confirmation number
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/DeliveryConfirmationNumber").Count Then
                    ' Queries use // and so match the element anywhere in the reply, e.g.
                    ' //DeliveryConfirmationV3.0Response/DeliveryConfirmationNumber. The If above
                    ' uses the node count as a Boolean, so a missing element leaves the
                    ' constructor's empty default.
                    TheLabelResponse._trackingNumber = LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/DeliveryConfirmationNumber").InnerText.Trim
                End If

                '--- Get the label image
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/DeliveryConfirmationLabel").Count Then
                    ' The label is decoded only for PDF or TIFF; with image type None the label
                    ' element is ignored.
                    If TheLabelResponse._labelImageType = USPSDeliveryConfirmationService.ImageTypes.PDF Then

                        'get the PDF label
                        TheLabelResponse._pdfImage.PDF = System.Convert.FromBase64String(LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/DeliveryConfirmationLabel").InnerText)

                    ElseIf TheLabelResponse._labelImageType = USPSDeliveryConfirmationService.ImageTypes.TIFF Then

                        ' The MemoryStream is not disposed here. System.Drawing.Image requires its
                        ' source stream to stay open for the image's lifetime, so disposing it
                        ' would break later use of the image.
                        TheLabelResponse._graphicImage.Image = System.Drawing.Image.FromStream(New System.IO.MemoryStream(System.Convert.FromBase64String(LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/DeliveryConfirmationLabel").InnerText)))

                    End If
                End If

                '--- Grab the To Name
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/ToName").Count Then
                    ' Name, firm, address lines and city pass through UspsUtilities.HTMLDecode
                    ' before they are stored.
                    TheLabelResponse._consignee.Name = UspsUtilities.HTMLDecode(LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/ToName").InnerText)
                End If

                '--- Grab the To Firm
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/ToFirm").Count Then
                    TheLabelResponse._consignee.Company = UspsUtilities.HTMLDecode(LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/ToFirm").InnerText)
                End If

                '--- Grab the To Address1
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/ToAddress1").Count Then
                    TheLabelResponse._consignee.SuiteOrApartment = UspsUtilities.HTMLDecode(LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/ToAddress1").InnerText)
                End If

                '--- Grab the To Address2
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/ToAddress2").Count Then
                    TheLabelResponse._consignee.StreetAddress = UspsUtilities.HTMLDecode(LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/ToAddress2").InnerText)
                End If

                '--- Grab the ToCity
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/ToCity").Count Then
                    TheLabelResponse._consignee.City = UspsUtilities.HTMLDecode(LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/ToCity").InnerText)
                End If

                '--- Grab the ToState
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/ToState").Count Then
                    ' State and both ZIP parts are stored raw, with no decoding or trimming, while
                    ' the tracking number and Postnet are trimmed.
                    TheLabelResponse._consignee.State = LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/ToState").InnerText
                End If

                '--- Grab the ToZip5
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/ToZip5").Count Then
                    TheLabelResponse._consignee.Zip5 = LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/ToZip5").InnerText
                End If

                '--- Grab the ToZip4
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/ToZip4").Count Then
                    TheLabelResponse._consignee.Zip4 = LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/ToZip4").InnerText
                End If

                '--- Grab the postnet number
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/Postnet").Count Then
                    TheLabelResponse._postnet = LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/Postnet").InnerText.Trim
                End If

                '--- Get the receipt
                If LabelTransaction.XMLResponse.SelectNodes("//" & xmlLabelResponseMethodName & "Response/DeliveryConfirmationReceipt").Count Then

                    If TheLabelResponse._labelImageType = USPSDeliveryConfirmationService.ImageTypes.PDF Then

                        ' For PDF the receipt flag is set just before decoding. If decoding
                        ' throws, the Catch below fails the whole transaction, so the flag never
                        ' reaches the caller.
                        TheLabelResponse._pdfImage.PDFReceiptHasBeenSet = True
                        TheLabelResponse._pdfImage.PDFReceipt = System.Convert.FromBase64String(LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/DeliveryConfirmationReceipt").InnerText)

                    ElseIf TheLabelResponse._labelImageType = USPSDeliveryConfirmationService.ImageTypes.TIFF Then

                        TheLabelResponse._graphicImage.GraphicReceiptHasBeenSet = True
                        TheLabelResponse._graphicImage.Receipt = System.Drawing.Image.FromStream(New System.IO.MemoryStream(System.Convert.FromBase64String(LabelTransaction.XMLResponse.SelectSingleNode("//" & xmlLabelResponseMethodName & "Response/DeliveryConfirmationReceipt").InnerText)))
                    End If

                End If

            Catch oEx As Exception
                ' Only a fixed message is kept; the exception detail is dropped.
                LabelTransaction.IsError = True
                LabelTransaction.TransactionErrorMessage = "ERROR EXTRACTING RESPONSE FROM USPS"
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Looks for an Error element directly under XMLResponse (./Error, unlike the // searches used
    ''' during extraction). When one exists, it sets IsError and takes the first Description text as
    ''' the message. Does nothing if IsError is already set.
    ''' </summary>
    Private Sub CheckResponseForError(ByVal LabelTransaction As TransactionState)

        If Not LabelTransaction.IsError Then

            '--- Purpose of this code is to see if the response has an error
            '--- if the response has an Error node, we flag the error and take
            '--- its description as the error message
            If Not LabelTransaction.XMLResponse.SelectNodes("./Error").Count = 0 Then

                '--- Flag Error
                LabelTransaction.IsError = True

                '--- Check for description
                If LabelTransaction.XMLResponse.SelectNodes("./Error/Description").Count = 0 Then
                    ' An Error element without a Description still fails the transaction, with
                    ' this generic message.
                    LabelTransaction.TransactionErrorMessage = "THERE WAS AN ERROR, BUT NO DESCRIPTION CAN BE FOUND"
                Else
                    LabelTransaction.TransactionErrorMessage = LabelTransaction.XMLResponse.SelectSingleNode("./Error/Description").InnerText
                End If
            End If
        End If

    End Sub

End Class
