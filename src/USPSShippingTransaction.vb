' Holds everything a label request needs and normalizes it as it is set. The string setters ignore
' Nothing and most trim, weights never go negative, and the alternate ZIP is reduced through
' UspsUtilities. LabelRequester calls ValidateEmailAddresses before BuildXML reads the properties,
' and that call also passes stored strings to UspsUtilities.Trim and runs CheckAddress on both
' addresses. The email pattern is shared by the default IsEmailAddressValid property and
' ValidateEmailAddress. The post-date counts as entered only when it differs from an unassigned
' Date field.
Imports System.Text.RegularExpressions

<Serializable()> Public Class USPSShippingTransaction

    Private m_intWeightInOunces As Integer
    Private m_enmSelectedService As USPSShippingTransaction.Services
    Private m_bRequestSeperateReceiptPage As Boolean
    Private m_strAlternateShipFromZipCode As String
    Private m_enmLabelImageType As USPSDeliveryConfirmationService.ImageTypes
    Private m_strCustomerReferenceNumber As String
    ''' <summary>
    ''' Starts at the default Date value, which HasPostDateLabelDateBeenEntered treats as not
    ''' entered.
    ''' </summary>
    Private m_dtPostDateLabelDate As Date
    Private m_bAddressServiceRequestedFlag As Boolean
    Private m_enmLabelOption As USPSShippingTransaction.LabelOptions
    Private m_strSenderEmailFriendlyName As String
    Private m_strSenderEmailAddress As String
    Private m_strReceipientEmailFriendlyName As String
    Private m_strRecipientEmailAddress As String
    Private m_oConsigneeAddressInformation As _AddressBase
    Private m_oShipFromAddressInformation As _AddressBase
    ''' <summary>
    ''' Never assigned in this class, so it keeps the default Date value and serves as the
    ''' not-entered baseline.
    ''' </summary>
    Private m_dtDefaultDateObject As Date

    ''' <summary>
    ''' BuildXML does not send these integers; it maps LabelWithCustomerReceipt to Option 1 and any
    ''' other value to Option 2.
    ''' </summary>
    Public Enum LabelOptions As Integer
        LabelWithCustomerReceipt = 1
        BarcodeAndPackageIDCode = 2
    End Enum

    ''' <summary>
    ''' Only the member identity matters, since BuildXML writes a fixed service name per member, so
    ''' reordering does not change the request.
    ''' </summary>
    Public Enum Services As Integer
        FirstClass
        Priority
        ParcelPost
        BoundPrintedMatter
        MediaMail
        LibraryMail
    End Enum

    ''' <summary>
    ''' The defaults describe a First Class, zero-weight label with customer receipt and image type
    ''' None, with no optional elements.
    ''' </summary>
    Public Sub New()

        m_intWeightInOunces = 0
        m_enmSelectedService = USPSShippingTransaction.Services.FirstClass
        m_bRequestSeperateReceiptPage = False
        m_strAlternateShipFromZipCode = ""
        m_enmLabelImageType = USPSDeliveryConfirmationService.ImageTypes.None
        m_strCustomerReferenceNumber = ""
        m_bAddressServiceRequestedFlag = False
        m_enmLabelOption = LabelOptions.LabelWithCustomerReceipt
        m_strSenderEmailFriendlyName = ""
        m_strSenderEmailAddress = ""
        m_strRecipientEmailAddress = ""
        m_strReceipientEmailFriendlyName = ""

        m_oConsigneeAddressInformation = New _AddressBase
        m_oShipFromAddressInformation = New _AddressBase

    End Sub

    Public ReadOnly Property ShipFromAddressInformation() As _AddressBase
        Get
            Return m_oShipFromAddressInformation
        End Get
    End Property

    Public ReadOnly Property ConsigneeAddressInformation() As _AddressBase
        Get
            Return m_oConsigneeAddressInformation
        End Get
    End Property

    ''' <summary>
    ''' Returns False at the first bad address, checking the sender before the recipient, and sets
    ''' the matching message. Empty addresses are allowed and skipped. On success ErrorMessage is
    ''' left empty, since it is cleared at the start.
    ''' </summary>
    Friend Function ValidateEmailAddresses(ByRef ErrorMessage As String) As Boolean

        Dim blnReturnvalue As Boolean
        blnReturnvalue = True

        ErrorMessage = ""

        UspsUtilities.Trim(m_strCustomerReferenceNumber)
        UspsUtilities.Trim(m_strSenderEmailFriendlyName)
        UspsUtilities.Trim(m_strSenderEmailAddress)
        UspsUtilities.Trim(m_strReceipientEmailFriendlyName)
        UspsUtilities.Trim(m_strRecipientEmailAddress)

        m_oConsigneeAddressInformation.CheckAddress()
        m_oShipFromAddressInformation.CheckAddress()


        If m_strSenderEmailAddress <> "" Then

            If IsEmailAddressValid(m_strSenderEmailAddress) Then
                ' The pattern is anchored at both ends, so the match equals the whole address and
                ' reassigning it ByRef leaves the value unchanged.
                ValidateEmailAddress(m_strSenderEmailAddress)
            Else
                ErrorMessage = "INVALID SENDER EMAIL ADDRESS"
                blnReturnvalue = False
            End If

        End If


        ' The recipient is checked only if the sender passed, so at most one message is reported.
        If blnReturnvalue Then
            If m_strRecipientEmailAddress <> "" Then

                If IsEmailAddressValid(m_strRecipientEmailAddress) Then
                    ValidateEmailAddress(m_strRecipientEmailAddress)
                Else
                    ErrorMessage = "INVALID RECIPIENT EMAIL ADDRESS"
                    blnReturnvalue = False
                End If


            End If
        End If

        Return blnReturnvalue

    End Function

    Default Public ReadOnly Property IsEmailAddressValid(ByVal EmailAddressToCheck As String) As Boolean
        Get

            If IsNothing(EmailAddressToCheck) Then Return False

            Try
                Return Regex.IsMatch(EmailAddressToCheck, "^[^@\s]+@[A-Za-z0-9][-_.A-Za-z0-9]+\.[A-Za-z][-_.A-Za-z]+[A-Za-z]$")
            Catch oEx As Exception
                Return False
            End Try

        End Get
    End Property

    Private Sub ValidateEmailAddress(ByRef EmailAddressToCheck As String)
        Try
            EmailAddressToCheck = Regex.Match(EmailAddressToCheck, "^[^@\s]+@[A-Za-z0-9][-_.A-Za-z0-9]+\.[A-Za-z][-_.A-Za-z]+[A-Za-z]$").ToString
        Catch oEx As Exception

        End Try
    End Sub

    ''' <summary>
    ''' These setters ignore Nothing, keeping the previous value, and store trimmed text.
    ''' </summary>
    Public Property RecipientEmailAddress() As String
        Get
            Return m_strRecipientEmailAddress
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strRecipientEmailAddress = Value.Trim
            End If
        End Set
    End Property

    Public Property ReceipientEmailFriendlyName() As String
        Get
            Return m_strReceipientEmailFriendlyName
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strReceipientEmailFriendlyName = Value.Trim
            End If
        End Set
    End Property

    Public Property SenderEmailAddress() As String
        Get
            Return m_strSenderEmailAddress
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strSenderEmailAddress = Value.Trim
            End If
        End Set
    End Property

    Public Property SenderEmailFriendlyName() As String
        Get
            Return m_strSenderEmailFriendlyName
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strSenderEmailFriendlyName = Value.Trim
            End If
        End Set
    End Property

    Public Property LabelOption() As LabelOptions
        Get
            Return m_enmLabelOption
        End Get
        Set(ByVal Value As LabelOptions)
            If Not IsNothing(Value) Then
                m_enmLabelOption = Value
            End If
        End Set
    End Property

    Public Property AddressServiceRequestedFlag() As Boolean
        Get
            Return m_bAddressServiceRequestedFlag
        End Get
        Set(ByVal Value As Boolean)
            If Not IsNothing(Value) Then
                m_bAddressServiceRequestedFlag = Value
            End If
        End Set
    End Property

    Public Property CustomerReferenceNumber() As String
        Get
            Return m_strCustomerReferenceNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strCustomerReferenceNumber = Value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' If any of the Zip9, Zip5 or Zip4 checks passes, the stored value is UspsUtilities.GetZip5 of
    ''' the input; otherwise the input is kept trimmed. BuildXML omits POZipCode while the result is
    ''' empty.
    ''' </summary>
    Public Property AlternateShipFromZipCode() As String
        Get
            Return m_strAlternateShipFromZipCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then

                If UspsUtilities.Zip9Check(Value) Then
                    m_strAlternateShipFromZipCode = UspsUtilities.GetZip5(Value)
                ElseIf UspsUtilities.Zip5Check(Value) Then
                    m_strAlternateShipFromZipCode = UspsUtilities.GetZip5(Value)
                ElseIf UspsUtilities.Zip4Check(Value) Then
                    m_strAlternateShipFromZipCode = UspsUtilities.GetZip5(Value)
                Else
                    m_strAlternateShipFromZipCode = Value.Trim
                End If

            End If
        End Set
    End Property

    Public Property SeperateReceiptPageRequestedFlag() As Boolean
        Get
            Return m_bRequestSeperateReceiptPage
        End Get
        Set(ByVal Value As Boolean)
            If Not IsNothing(Value) Then
                m_bRequestSeperateReceiptPage = Value
            End If
        End Set
    End Property

    Public Property LabelImageType() As USPSDeliveryConfirmationService.ImageTypes
        Get
            Return m_enmLabelImageType
        End Get
        Set(ByVal Value As USPSDeliveryConfirmationService.ImageTypes)
            If Not IsNothing(Value) Then
                m_enmLabelImageType = Value
            End If
        End Set
    End Property

    Public Property Service() As Services
        Get
            Return m_enmSelectedService
        End Get
        Set(ByVal Value As Services)
            If Not IsNothing(Value) Then
                m_enmSelectedService = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Derived from the stored ounces, not stored itself. Reading divides by 16 and rounds to two
    ''' places with Decimal.Round's default banker's rounding: 20 oz gives 1.25, and 2 oz gives
    ''' 0.125, which becomes 0.12. Setting multiplies by 16 and rounds to whole ounces, so 1.03 lb
    ''' becomes 16.48 and then 16. Negative values are ignored.
    ''' </summary>
    Public Property WeightInPounds() As Decimal
        Get
            Return System.Decimal.Round(System.Convert.ToDecimal(m_intWeightInOunces) / 16, 2)
        End Get
        Set(ByVal Value As Decimal)
            If Not IsNothing(Value) AndAlso Value >= 0 Then
                m_intWeightInOunces = System.Convert.ToInt32(System.Decimal.Round(Value * 16, 0))
            End If
        End Set
    End Property

    Public Property WeightInOunces() As Integer
        Get
            Return m_intWeightInOunces
        End Get
        Set(ByVal Value As Integer)
            ' Negative input is stored as zero, which BuildXML sends as an empty WeightInOunces
            ' element.
            If IsNothing(Value) OrElse Value < 0 Then
                m_intWeightInOunces = 0
            Else
                m_intWeightInOunces = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Day and month are zero-padded to two digits and the year is appended unpadded, giving
    ''' day/month/year order with slashes.
    ''' </summary>
    Friend Function FormatLabelDate() As String
        Return m_dtPostDateLabelDate.Day.ToString.PadLeft(2, "0"c) & "/" & m_dtPostDateLabelDate.Month.ToString.PadLeft(2, "0"c) & "/" & m_dtPostDateLabelDate.Year
    End Function

    Friend ReadOnly Property HasPostDateLabelDateBeenEntered() As Boolean
        Get
            ' Only the date parts are compared, as short date strings in the current culture, so a
            ' time of day alone never counts as an entered date.
            Return Not m_dtPostDateLabelDate.ToShortDateString = m_dtDefaultDateObject.ToShortDateString
        End Get
    End Property

    Public Property PostDateLabelDate() As Date
        Get
            Return m_dtPostDateLabelDate
        End Get
        Set(ByVal Value As Date)
            If Not IsNothing(Value) Then
                m_dtPostDateLabelDate = Value
            End If
        End Set
    End Property

End Class
