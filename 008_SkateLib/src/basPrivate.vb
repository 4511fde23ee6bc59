''' <summary>
''' Encryption of values the server sends to the capture client. The client decrypts them with the
''' same provider and key string (its basUtilities.Decrypt), so both must stay in step.
''' </summary>
Module basPrivate

    ''' <summary>
    ''' Empty input comes back unchanged; otherwise the result is Base64.
    ''' </summary>
    Public Function Encrypt(ByVal pStr As String) As String
        Dim lobjSym As AutoLib.Encryption.Symmetric
        Dim lobjKey As AutoLib.Encryption.Data
        Dim lstrKey As String = "ENCRYPTION_KEY_PLACEHOLDER"

        If pStr.Length = 0 Then
            Return pStr
        End If

        lobjSym = New AutoLib.Encryption.Symmetric(AutoLib.Encryption.Symmetric.Provider.Rijndael, True)
        lobjKey = New AutoLib.Encryption.Data(lstrKey)

        Return lobjSym.Encrypt(New AutoLib.Encryption.Data(pStr), lobjKey).ToBase64
    End Function

End Module
