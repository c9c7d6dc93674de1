''' <summary>
''' The licence check. A key is hexadecimal text whose bytes, each XOR-ed with the characters of the
''' XOR key in turn, spell the product name that the registry path names. A valid key is kept as
''' UnlockKey under HKEY_CURRENT_USER\RegistryPath, and VerifyKey reads it back.
''' </summary>
Friend Class ComponentUnlocker

    Private m_strXorKey As String
    Private m_strRegistryPath As String
    Private m_bIsUnlocked As Boolean

    Sub New(ByVal XorKey As String, ByVal RegistryPath As String)

        m_strXorKey = XorKey
        m_strRegistryPath = RegistryPath
        m_bIsUnlocked = False

    End Sub

    ''' <summary>
    ''' Nothing, an empty, malformed or wrong key returns False and changes nothing.
    ''' </summary>
    Friend Function UnlockComponent(ByVal Key As String) As Boolean

        If Not IsKeyValid(Key) Then Return False

        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\" & m_strRegistryPath, "UnlockKey", Key)
        m_bIsUnlocked = True
        Return True

    End Function

    ''' <summary>
    ''' Unlocked exactly when a valid key is stored, so a removed or altered key locks again.
    ''' </summary>
    Friend Sub VerifyKey()

        m_bIsUnlocked = IsKeyValid(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\" & m_strRegistryPath, "UnlockKey", Nothing))

    End Sub

    Friend ReadOnly Property IsDLLUnlocked() As Boolean
        Get
            Return m_bIsUnlocked
        End Get
    End Property

    Private Function IsKeyValid(ByVal Key As String) As Boolean

        Dim strProductName As String = m_strRegistryPath.Split("\"c)(1)
        Dim intByte As Integer

        If IsNothing(Key) OrElse Key.Length <> strProductName.Length * 2 Then Return False

        For intIndex As Integer = 0 To strProductName.Length - 1
            If Not Integer.TryParse(Key.Substring(intIndex * 2, 2), System.Globalization.NumberStyles.AllowHexSpecifier, Nothing, intByte) Then Return False
            If (intByte Xor AscW(m_strXorKey(intIndex Mod m_strXorKey.Length))) <> AscW(strProductName(intIndex)) Then Return False
        Next

        Return True

    End Function

End Class
