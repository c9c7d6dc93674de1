''' <summary>
''' Public facade that owns one LicenseInfo, ComponentUnlocker, LabelRequester and PrintService and
''' forwards each call to one of them. The label-request methods differ only in the USPSLabelMode
''' name they pass to LabelRequester.RequestLabel, which picks the endpoint. The test methods build
''' fixed sample transactions. Timeout and proxy properties read and write values held on
''' UspsUtilities, while the user ID lives in this instance's LicenseInfo. USPSUserID must be set
''' and the component unlocked before any label request can succeed.
''' </summary>
Public Class USPSDeliveryConfirmationService

    Private m_oUSPSLicense As LicenseInfo
    Private m_oCOMKey As ComponentUnlocker
    Private m_oLabelRequester As LabelRequester
    Private m_strDllVersion As String
    ''' <summary>
    ''' Both constants are used only as arguments to the ComponentUnlocker constructor in New.
    ''' </summary>
    Private Const m_ksCONST_REG_PATH As String = "SOFTWARE\USPSDeliveryConfirmationTool\Settings"
    Private Const m_ksXORKEY As String = "YOUR_XOR_KEY"
    Private m_oPrintService As PrintService

    ''' <summary>
    ''' None is the default on new transactions and responses. BuildXML sends its name literally,
    ''' and extraction keeps no label image for it.
    ''' </summary>
    Public Enum ImageTypes
        TIFF
        PDF
        None
    End Enum
    ''' <summary>
    ''' RequestLabel receives these names as strings via ToString, and BuildXML compares them with
    ''' the literals Certify and Production. Renaming a member therefore silently changes which
    ''' endpoint is used. Test matches neither and reaches the test URL by fallthrough.
    ''' </summary>
    Private Enum USPSLabelMode
        Production
        Certify
        Test
    End Enum

    Sub New()

        m_oUSPSLicense = New LicenseInfo()
        m_oCOMKey = New ComponentUnlocker(m_ksXORKEY, m_ksCONST_REG_PATH)
        m_oLabelRequester = New LabelRequester
        m_strDllVersion = UspsUtilities.GetAssemblyVersion
        m_oPrintService = New PrintService

    End Sub

    ''' <summary>
    ''' Forwards to PrintService.PrintLabel together with the unlocker; the Boolean result and
    ''' ErrorMessage come back unchanged.
    ''' </summary>
    Public Function PrintGraphicLabelImage(ByVal LabelResponse As USPSLabelResponse, ByRef ErrorMessage As String) As Boolean

        Return m_oPrintService.PrintLabel(LabelResponse, ErrorMessage, m_oCOMKey)

    End Function

    Public Function GetListOfAvailablePrinters() As String()

        Return m_oPrintService.GetAllPrinters()

    End Function

    Public Sub UnAssignPrinter()

        ' An empty name is what this class uses to clear the assignment.
        m_oPrintService.AssignedPrinter = ""

    End Sub

    Public Sub AssignPrinter(ByVal PrinterNameToAssign As String)

        ' Unlike UnAssignPrinter, assigning calls VerifyKey first.
        m_oCOMKey.VerifyKey()
        m_oPrintService.AssignedPrinter = PrinterNameToAssign

    End Sub

    Public ReadOnly Property IsAssignedPrinterValid() As Boolean
        Get
            Return m_oPrintService.IsAssignedPrinterValid
        End Get
    End Property

    Public ReadOnly Property GetAssignedPrinterName() As String
        Get
            Return m_oPrintService.GetAssignedPrinterName
        End Get
    End Property

    Public ReadOnly Property IsPrinterAssigned() As Boolean
        Get
            Return m_oPrintService.IsPrinterAssigned
        End Get
    End Property

#Region "Production Methods"
    Public Function DeliveryConfirmationLabelRequest(ByVal TheShippingTransaction As USPSShippingTransaction) As USPSLabelResponse

        ' Sends the caller's transaction with mode Production; the Certify variant below differs
        ' only in the mode name.
        Return m_oLabelRequester.RequestLabel(TheShippingTransaction, m_oUSPSLicense, m_oCOMKey, USPSLabelMode.Production.ToString())

    End Function

    Public Function DeliveryConfirmationCertifyLabelRequest(ByVal TheShippingTransaction As USPSShippingTransaction) As USPSLabelResponse

        Return m_oLabelRequester.RequestLabel(TheShippingTransaction, m_oUSPSLicense, m_oCOMKey, USPSLabelMode.Certify.ToString())

    End Function
#End Region

#Region "Test Methods"
    ''' <summary>
    ''' Builds a fixed sample transaction (TIFF label with customer receipt, Priority, 2 ounces) and
    ''' sends it in Test mode. The stored user ID and unlock state are still required.
    ''' </summary>
    Public Function PreDefinedDeliveryConfirmationTestRequest1() As USPSLabelResponse

        Dim ShippingTransaction As USPSShippingTransaction
        ShippingTransaction = New USPSShippingTransaction

        ShippingTransaction.LabelOption = USPSShippingTransaction.LabelOptions.LabelWithCustomerReceipt

        ShippingTransaction.ShipFromAddressInformation.Name = "John Smith"
        ShippingTransaction.ShipFromAddressInformation.StreetAddress = "475 L'Enfant Plaza, SW"
        ShippingTransaction.ShipFromAddressInformation.City = "Washington"
        ShippingTransaction.ShipFromAddressInformation.State = "DC"
        ShippingTransaction.ShipFromAddressInformation.Zip5 = "20260"

        ShippingTransaction.ConsigneeAddressInformation.Name = "Joe Customer"
        ShippingTransaction.ConsigneeAddressInformation.SuiteOrApartment = "STE 201"
        ShippingTransaction.ConsigneeAddressInformation.StreetAddress = "6060 PRIMACY PKWY"
        ShippingTransaction.ConsigneeAddressInformation.City = "MEMPHIS"
        ShippingTransaction.ConsigneeAddressInformation.State = "TN"

        ShippingTransaction.WeightInOunces = 2
        ShippingTransaction.Service = USPSShippingTransaction.Services.Priority
        ShippingTransaction.LabelImageType = ImageTypes.TIFF

        Return m_oLabelRequester.RequestLabel(ShippingTransaction, m_oUSPSLicense, m_oCOMKey, USPSLabelMode.Test.ToString())

    End Function

    ''' <summary>
    ''' Extends the first sample with firms, ZIP+4, an alternate ship-from ZIP, a post-date, a
    ''' reference number and the address-service flag, so most optional request elements are
    ''' exercised.
    ''' </summary>
    Public Function PreDefinedDeliveryConfirmationTestRequest2() As USPSLabelResponse

        Dim ShippingTransaction As USPSShippingTransaction
        ShippingTransaction = New USPSShippingTransaction

        ShippingTransaction.LabelOption = USPSShippingTransaction.LabelOptions.LabelWithCustomerReceipt

        ShippingTransaction.ShipFromAddressInformation.Name = "John Smith"
        ShippingTransaction.ShipFromAddressInformation.Company = "U.S. Postal Headquarters"
        ShippingTransaction.ShipFromAddressInformation.StreetAddress = "475 L'Enfant Plaza, SW"
        ShippingTransaction.ShipFromAddressInformation.City = "Washington"
        ShippingTransaction.ShipFromAddressInformation.State = "DC"
        ShippingTransaction.ShipFromAddressInformation.Zip5 = "20260"
        ShippingTransaction.ShipFromAddressInformation.Zip4 = "0004"

        ShippingTransaction.ConsigneeAddressInformation.Name = "Joe Customer"
        ShippingTransaction.ConsigneeAddressInformation.Company = "U.S. Postal Service NCSC"
        ShippingTransaction.ConsigneeAddressInformation.SuiteOrApartment = "STE 201"
        ShippingTransaction.ConsigneeAddressInformation.StreetAddress = "6060 PRIMACY PKWY"
        ShippingTransaction.ConsigneeAddressInformation.City = "MEMPHIS"
        ShippingTransaction.ConsigneeAddressInformation.State = "TN"
        ShippingTransaction.ConsigneeAddressInformation.Zip5 = "381195718"

        ShippingTransaction.WeightInOunces = 2
        ShippingTransaction.Service = USPSShippingTransaction.Services.Priority
        ShippingTransaction.AlternateShipFromZipCode = "20260"
        ShippingTransaction.LabelImageType = ImageTypes.TIFF
        ShippingTransaction.PostDateLabelDate = CDate("08/07/2004")
        ShippingTransaction.CustomerReferenceNumber = "A45-3928"
        ShippingTransaction.AddressServiceRequestedFlag = True

        Return m_oLabelRequester.RequestLabel(ShippingTransaction, m_oUSPSLicense, m_oCOMKey, USPSLabelMode.Test.ToString())

    End Function

#End Region

#Region "API Props"

    ''' <summary>
    ''' Read once in New from UspsUtilities.GetAssemblyVersion.
    ''' </summary>
    Public ReadOnly Property Version() As String
        Get
            Return m_strDllVersion
        End Get
    End Property

    ''' <summary>
    ''' Delegates to ComponentUnlocker; IsUnlocked then reports the same unlocker state that
    ''' RequestLabel checks.
    ''' </summary>
    Public Function UnlockComponent(ByVal Key As String) As Boolean
        Return m_oCOMKey.UnlockComponent(Key)
    End Function

    Public ReadOnly Property IsUnlocked() As Boolean
        Get
            Return m_oCOMKey.IsDLLUnlocked
        End Get
    End Property

    ''' <summary>
    ''' Exposed in whole units while UspsUtilities stores the value times 1000: setting 30 stores
    ''' 30000, and reading gives 30000 / 1000 = 30. Values outside 5 to 100 are ignored and leave
    ''' the old setting in place.
    ''' </summary>
    Public Property ConnectionTimeout() As Integer
        Get
            Return UspsUtilities.ConnectionTimeout / 1000
        End Get
        Set(ByVal Value As Integer)

            If Not IsNothing(Value) Then
                If Value >= 5 AndAlso Value <= 100 Then
                    UspsUtilities.ConnectionTimeout = Value * 1000
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Proxy values are kept on UspsUtilities, not on this object, so every service instance shares
    ''' them.
    ''' </summary>
    Public Property ProxyPort() As Integer
        Get
            Return UspsUtilities.ProxySettings.ProxyPort
        End Get
        Set(ByVal Value As Integer)
            UspsUtilities.ProxySettings.ProxyPort = Value
        End Set
    End Property

    Public Property ProxyPassword() As String
        Get
            Return UspsUtilities.ProxySettings.ProxyPassword
        End Get
        Set(ByVal Value As String)
            UspsUtilities.ProxySettings.ProxyPassword = Value
        End Set
    End Property

    Public Property ProxyID() As String
        Get
            Return UspsUtilities.ProxySettings.ProxyID
        End Get
        Set(ByVal Value As String)
            UspsUtilities.ProxySettings.ProxyID = Value
        End Set
    End Property

    Public Property ProxyEnabled() As Boolean
        Get
            Return UspsUtilities.ProxySettings.ProxyEnabled
        End Get
        Set(ByVal Value As Boolean)
            UspsUtilities.ProxySettings.ProxyEnabled = Value
        End Set
    End Property

    Public Property ProxyDomain() As String
        Get
            Return UspsUtilities.ProxySettings.ProxyDomain
        End Get
        Set(ByVal Value As String)
            UspsUtilities.ProxySettings.ProxyDomain = Value
        End Set
    End Property

    Public Property ProxyAddress() As String
        Get
            Return UspsUtilities.ProxySettings.ProxyAddress
        End Get
        Set(ByVal Value As String)
            UspsUtilities.ProxySettings.ProxyAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in the LicenseInfo owned by this instance, whose setter trims and ignores Nothing.
    ''' </summary>
    Public Property USPSUserID() As String
        Get
            Return m_oUSPSLicense.USPSUserID
        End Get
        Set(ByVal Value As String)
            m_oUSPSLicense.USPSUserID = Value
        End Set
    End Property

#End Region

End Class
