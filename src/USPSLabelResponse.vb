''' <summary>
''' Result object for one label request: LabelRequester fills the Friend fields directly, and
''' callers read them through read-only properties. The consignee fields come from the USPS reply
''' rather than from the request. Only one of the PDF or graphic records is filled, according to
''' LabelImageType.
''' </summary>
<Serializable()> Public Class USPSLabelResponse

    Friend _consignee As _AddressBase
    Friend _trackingNumber As String
    Friend _transactionErrorMessage As String
    ''' <summary>
    ''' Set True only by RequestLabel after a fully successful request; every failure path leaves it
    ''' False.
    ''' </summary>
    Friend _transactionSuccessful As Boolean
    Friend _graphicImage As _GraphicRecord
    Friend _pdfImage As _PDFRecord
    Friend _labelImageType As USPSDeliveryConfirmationService.ImageTypes
    Friend _postnet As String
    ''' <summary>
    ''' Includes the endpoint URL that precedes the request XML.
    ''' </summary>
    Friend _requestXml As String
    Friend _responseXml As String

    ''' <summary>
    ''' Every string starts empty and every nested record object exists, so a failed response can be
    ''' read through any property.
    ''' </summary>
    Sub New()
        _trackingNumber = ""
        _transactionErrorMessage = ""
        _transactionSuccessful = False
        _postnet = ""

        _consignee = New _AddressBase
        _graphicImage = New _GraphicRecord
        _pdfImage = New _PDFRecord
        _labelImageType = USPSDeliveryConfirmationService.ImageTypes.None
        _requestXml = ""
        _responseXml = ""

    End Sub

    ''' <summary>
    ''' Holds the reply's OuterXml, including USPS Error replies.
    ''' </summary>
    Public ReadOnly Property ResponseXMLDoc() As String
        Get
            Return _responseXml
        End Get
    End Property

    Public ReadOnly Property RequestXMLDoc() As String
        Get
            Return _requestXml
        End Get
    End Property

    Public ReadOnly Property PDFLabelImageResponse() As _PDFRecord
        Get
            Return _pdfImage
        End Get
    End Property

    Public ReadOnly Property GraphicLabelImageResponse() As _GraphicRecord
        Get
            Return _graphicImage
        End Get
    End Property

    Public ReadOnly Property LabelImageType() As USPSDeliveryConfirmationService.ImageTypes
        Get
            Return _labelImageType
        End Get
    End Property

    ''' <summary>
    ''' Reflects the consignee echoed in the USPS reply; fields missing from the reply keep the
    ''' _AddressBase defaults.
    ''' </summary>
    Public ReadOnly Property ConsigneeName() As String
        Get
            Return _consignee.Name
        End Get
    End Property

    Public ReadOnly Property ConsigneeCompany() As String
        Get
            Return _consignee.Company
        End Get
    End Property

    Public ReadOnly Property ConsigneeZip5() As String
        Get
            Return _consignee.Zip5
        End Get
    End Property

    Public ReadOnly Property ConsigneeZip4() As String
        Get
            Return _consignee.Zip4
        End Get
    End Property

    Public ReadOnly Property ConsigneeState() As String
        Get
            Return _consignee.State
        End Get
    End Property

    Public ReadOnly Property ConsigneeCity() As String
        Get
            Return _consignee.City
        End Get
    End Property

    Public ReadOnly Property ConsigneeSuiteOrApartment() As String
        Get
            Return _consignee.SuiteOrApartment
        End Get
    End Property

    Public ReadOnly Property ConsigneeStreetAddress() As String
        Get
            Return _consignee.StreetAddress
        End Get
    End Property

    Public ReadOnly Property Postnet() As String
        Get
            Return _postnet
        End Get
    End Property

    Public ReadOnly Property TransactionSuccessful() As Boolean
        Get
            Return _transactionSuccessful
        End Get
    End Property

    Public ReadOnly Property TransactionErrorMessage() As String
        Get
            Return _transactionErrorMessage
        End Get
    End Property

    Public ReadOnly Property TrackingNumber() As String
        Get
            Return _trackingNumber
        End Get
    End Property

End Class
