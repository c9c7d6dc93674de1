''' <summary>
''' Holds the USPS user ID that RequestLabel checks first and BuildXML sends as USERID.
''' </summary>
Class LicenseInfo

    Private m_strUSPSUserID As String
    Sub New()

        m_strUSPSUserID = ""

    End Sub


    ''' <summary>
    ''' Returns True only when the ID is non-empty after trimming; otherwise it writes the error
    ''' text into ErrorMessage.
    ''' </summary>
    Friend Function Validate(ByRef ErrorMessage As String) As Boolean

        UspsUtilities.Trim(m_strUSPSUserID)

        If m_strUSPSUserID = "" Then
            ErrorMessage = "INVALID USPS USER ID IN LICENSE OBJECT"
        Else
            Return True
        End If

        Return False

    End Function

    Public Property USPSUserID() As String
        Get
            Return m_strUSPSUserID
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                m_strUSPSUserID = Value.Trim
            End If
        End Set
    End Property

End Class
