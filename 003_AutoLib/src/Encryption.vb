Imports System.Security.Cryptography
Imports System.Text

Namespace Encryption

    ''' <summary>
    ''' a block of bytes that is read and written as text or Base64
    ''' </summary>
    Public Class Data

        Private mBytes As Byte() = New Byte() {}

        Public Sub New()
        End Sub

        Public Sub New(ByVal Text As String)
            mBytes = Encoding.UTF8.GetBytes(Text)
        End Sub

        Public Sub New(ByVal Bytes As Byte())
            mBytes = Bytes
        End Sub

        Public ReadOnly Property Bytes() As Byte()
            Get
                Return mBytes
            End Get
        End Property

        Public Property Base64() As String
            Get
                Return Convert.ToBase64String(mBytes)
            End Get
            Set(ByVal value As String)
                mBytes = Convert.FromBase64String(value)
            End Set
        End Property

        Public Function ToBase64() As String
            Return Base64
        End Function

        Public Overrides Function ToString() As String
            Return Encoding.UTF8.GetString(mBytes)
        End Function

    End Class

    ''' <summary>
    ''' symmetric encryption of Data with a key made from a password
    ''' </summary>
    Public Class Symmetric

        Public Enum Provider
            DES
            RC2
            Rijndael
            TripleDES
        End Enum

        Private mAlgorithm As SymmetricAlgorithm
        Private mUseDefaultIV As Boolean

        Public Sub New(ByVal AlgorithmProvider As Provider, Optional ByVal UseDefaultInitializationVector As Boolean = True)
            Select Case AlgorithmProvider
                Case Provider.DES : mAlgorithm = New DESCryptoServiceProvider()
                Case Provider.RC2 : mAlgorithm = New RC2CryptoServiceProvider()
                Case Provider.TripleDES : mAlgorithm = New TripleDESCryptoServiceProvider()
                Case Else : mAlgorithm = New RijndaelManaged()
            End Select
            mUseDefaultIV = UseDefaultInitializationVector
        End Sub

        Public Function Encrypt(ByVal Plain As Data, ByVal Key As Data) As Data
            Dim iv As Byte() = MakeIV()
            Using enc As ICryptoTransform = mAlgorithm.CreateEncryptor(MakeKey(Key), iv)
                Dim cipher As Byte() = enc.TransformFinalBlock(Plain.Bytes, 0, Plain.Bytes.Length)
                If mUseDefaultIV Then Return New Data(cipher)
                ' a random vector travels in front of the cipher text
                Dim result(iv.Length + cipher.Length - 1) As Byte
                iv.CopyTo(result, 0)
                cipher.CopyTo(result, iv.Length)
                Return New Data(result)
            End Using
        End Function

        Public Function Decrypt(ByVal Encrypted As Data, ByVal Key As Data) As Data
            Dim bytes As Byte() = Encrypted.Bytes
            Dim iv As Byte() = MakeIV()
            Dim start As Integer = 0
            If Not mUseDefaultIV Then
                Array.Copy(bytes, iv, iv.Length)
                start = iv.Length
            End If
            Using dec As ICryptoTransform = mAlgorithm.CreateDecryptor(MakeKey(Key), iv)
                Return New Data(dec.TransformFinalBlock(bytes, start, bytes.Length - start))
            End Using
        End Function

        Private Function MakeKey(ByVal Key As Data) As Byte()
            Dim size As Integer = mAlgorithm.LegalKeySizes(0).MaxSize \ 8
            Using sha As New SHA256Managed()
                Dim hash As Byte() = sha.ComputeHash(Key.Bytes)
                ReDim Preserve hash(size - 1)
                Return hash
            End Using
        End Function

        Private Function MakeIV() As Byte()
            Dim size As Integer = mAlgorithm.BlockSize \ 8
            Dim iv(size - 1) As Byte
            If mUseDefaultIV Then
                For i As Integer = 0 To size - 1
                    iv(i) = CByte((i * 31 + 7) Mod 256)
                Next
            Else
                RandomNumberGenerator.Create().GetBytes(iv)
            End If
            Return iv
        End Function

    End Class

End Namespace
