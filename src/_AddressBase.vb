''' <summary>
''' One address of a shipment. Setters ignore Nothing and keep the prior value, and trim.
''' </summary>
<Serializable()> Public Class _AddressBase

    ''' <summary>
    ''' New sets every field to "" and no setter stores Nothing, so every getter returns a string,
    ''' empty at worst.
    ''' </summary>
    Private m_strName As String
    Private m_strCompany As String
    Private m_strSuiteOrApartment As String
    Private m_strStreetAddress As String
    Private m_strCity As String
    Private m_strState As String
    ''' <summary>
    ''' Zip5 can hold a nine-digit or ZIP+4 form until CheckAddress splits it; the setter trims but
    ''' does not check the format.
    ''' </summary>
    Private m_strZip5 As String
    Private m_strZip4 As String

    Sub New()

        m_strName = ""
        m_strCompany = ""
        m_strSuiteOrApartment = ""
        m_strStreetAddress = ""
        m_strCity = ""
        m_strState = ""
        m_strZip5 = ""
        m_strZip4 = ""

    End Sub

    ''' <summary>
    ''' A nine-digit ZIP or a ZIP+4 written in Zip5 is split: Zip5 keeps the first five digits and
    ''' Zip4 takes the last four.
    ''' </summary>
    Friend Sub CheckAddress()

        ' Both checks trim before matching. Zip4 is taken before Zip5 is shortened, since both
        ' read m_strZip5: "381195718" gives Zip4 "5718", then Zip5 "38119". Any other form, such
        ' as "2026", leaves both fields as they are, including a Zip4 set earlier.
        If UspsUtilities.Zip9Check(m_strZip5) OrElse UspsUtilities.Zip4Check(m_strZip5) Then
            m_strZip4 = Right(m_strZip5, 4)
            m_strZip5 = UspsUtilities.GetZip5(m_strZip5)
        End If

    End Sub

    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal Value As String)
            ' Nothing leaves the old value in place, while "" or blanks clear it to "", because
            ' blanks trim to an empty string.
            If Not IsNothing(Value) Then
                m_strName = Value.Trim
            End If
        End Set
    End Property

    Public Property Company() As String
        Get
            Return m_strCompany
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strCompany = Value.Trim
            End If
        End Set
    End Property

    Public Property SuiteOrApartment() As String
        Get
            Return m_strSuiteOrApartment
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strSuiteOrApartment = Value.Trim
            End If
        End Set
    End Property

    Public Property StreetAddress() As String
        Get
            Return m_strStreetAddress
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strStreetAddress = Value.Trim
            End If
        End Set
    End Property

    Public Property City() As String
        Get
            Return m_strCity
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strCity = Value.Trim
            End If
        End Set
    End Property

    Public Property State() As String
        Get
            Return m_strState
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strState = Value.Trim
            End If
        End Set
    End Property

    Public Property Zip5() As String
        Get
            Return m_strZip5
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strZip5 = Value.Trim
            End If
        End Set
    End Property

    Public Property Zip4() As String
        Get
            Return m_strZip4
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                ' A Zip4 set here is kept unless CheckAddress later finds a nine-digit or ZIP+4
                ' value in Zip5 and overwrites it.
                m_strZip4 = Value.Trim
            End If
        End Set
    End Property

End Class
