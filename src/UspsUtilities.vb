''' <summary>
''' Shared helpers and settings of the library. The timeout and the proxy settings live here, so
''' every service instance uses the same values.
''' </summary>
Friend Module UspsUtilities

    ''' <summary>
    ''' In milliseconds. The service's ConnectionTimeout property reads and sets it in seconds.
    ''' </summary>
    Friend ConnectionTimeout As Integer = 30000
    Friend ProxySettings As New ProxyInformation

    Friend Class ProxyInformation
        Friend ProxyEnabled As Boolean = False
        Friend ProxyAddress As String = ""
        Friend ProxyPort As Integer = 0
        Friend ProxyID As String = ""
        Friend ProxyPassword As String = ""
        Friend ProxyDomain As String = ""
    End Class

    ''' <summary>
    ''' Trims in place. Nothing becomes "".
    ''' </summary>
    Friend Sub Trim(ByRef Value As String)
        If IsNothing(Value) Then
            Value = ""
        Else
            Value = Value.Trim
        End If
    End Sub

    Friend Function HTMLDecode(ByVal Value As String) As String
        Return System.Net.WebUtility.HtmlDecode(Value)
    End Function

    Friend Function GetAssemblyVersion() As String
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function

    Friend Function Zip5Check(ByVal Value As String) As Boolean
        Return Regex.IsMatch(Value.Trim, "^[0-9]{5}$")
    End Function

    Friend Function Zip9Check(ByVal Value As String) As Boolean
        Return Regex.IsMatch(Value.Trim, "^[0-9]{9}$")
    End Function

    ''' <summary>
    ''' A ZIP+4 written 12345-6789.
    ''' </summary>
    Friend Function Zip4Check(ByVal Value As String) As Boolean
        Return Regex.IsMatch(Value.Trim, "^[0-9]{5}-[0-9]{4}$")
    End Function

    Friend Function GetZip5(ByVal Value As String) As String
        Return Value.Trim.Substring(0, 5)
    End Function

    ''' <summary>
    ''' Sends SB as an HTTP GET, the XML after "XML=" URL-encoded, and loads the reply into
    ''' XMLResponse. Any failure sets IsError and a fixed message.
    ''' </summary>
    Friend Sub ProcessXMLRequest(ByVal TheTransaction As TransactionState)

        Dim strRequest As String = TheTransaction.SB.ToString()
        Dim intXMLStart As Integer = strRequest.IndexOf("XML=") + 4

        Try
            Dim oRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(strRequest.Substring(0, intXMLStart) & System.Net.WebUtility.UrlEncode(strRequest.Substring(intXMLStart)))
            oRequest.Timeout = ConnectionTimeout

            If ProxySettings.ProxyEnabled Then
                oRequest.Proxy = New System.Net.WebProxy(ProxySettings.ProxyAddress, ProxySettings.ProxyPort)
                oRequest.Proxy.Credentials = New System.Net.NetworkCredential(ProxySettings.ProxyID, ProxySettings.ProxyPassword, ProxySettings.ProxyDomain)
            End If

            Using oResponse As System.Net.WebResponse = oRequest.GetResponse()
                TheTransaction.XMLResponse.Load(oResponse.GetResponseStream())
            End Using
        Catch oEx As Exception
            TheTransaction.IsError = True
            TheTransaction.TransactionErrorMessage = "ERROR COMMUNICATING WITH USPS"
        End Try

    End Sub

End Module
