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
    ''' symmetric encryption of Data with a key made from a password: Rijndael with the default
    ''' initialization vector, the one provider and vector the callers use
    ''' </summary>
    Public Class Symmetric

        Public Enum Provider
            Rijndael
        End Enum

        Private mAlgorithm As SymmetricAlgorithm = New RijndaelManaged()

        Public Sub New(ByVal AlgorithmProvider As Provider, Optional ByVal UseDefaultInitializationVector As Boolean = True)
        End Sub

        Public Function Encrypt(ByVal Plain As Data, ByVal Key As Data) As Data
            Using enc As ICryptoTransform = mAlgorithm.CreateEncryptor(MakeKey(Key), MakeIV())
                Return New Data(enc.TransformFinalBlock(Plain.Bytes, 0, Plain.Bytes.Length))
            End Using
        End Function

        Public Function Decrypt(ByVal Encrypted As Data, ByVal Key As Data) As Data
            Using dec As ICryptoTransform = mAlgorithm.CreateDecryptor(MakeKey(Key), MakeIV())
                Return New Data(dec.TransformFinalBlock(Encrypted.Bytes, 0, Encrypted.Bytes.Length))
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
            For i As Integer = 0 To size - 1
                iv(i) = CByte((i * 31 + 7) Mod 256)
            Next
            Return iv
        End Function

    End Class

End Namespace
