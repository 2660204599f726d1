Imports System.Security.Cryptography
Imports System.Text

Namespace Global.Deployment

    ''' <summary>Symmetric encryption of Data with a key; with a fixed IV the same input gives the same output.</summary>
    Public Class Symmetric
        Public Enum Provider
            Rijndael
        End Enum

        Private ReadOnly _algorithm As SymmetricAlgorithm

        Public Sub New(ByVal provider As Provider, ByVal useDefaultInitializationVector As Boolean)
            _algorithm = New RijndaelManaged()
            If useDefaultInitializationVector Then _algorithm.IV = New Byte(15) {}
        End Sub

        Public Function Encrypt(ByVal d As Data, ByVal key As Data) As Data
            Return New Data With {.Bytes = Transform(_algorithm.CreateEncryptor(KeyBytes(key), _algorithm.IV), d.Bytes)}
        End Function

        Public Function Decrypt(ByVal d As Data, ByVal key As Data) As Data
            Return New Data With {.Bytes = Transform(_algorithm.CreateDecryptor(KeyBytes(key), _algorithm.IV), d.Bytes)}
        End Function

        ' The key is cut or padded with zeros to the 16-byte key size.
        Private Shared Function KeyBytes(ByVal key As Data) As Byte()
            Dim k(15) As Byte
            Array.Copy(key.Bytes, k, Math.Min(16, key.Bytes.Length))
            Return k
        End Function

        Private Shared Function Transform(ByVal t As ICryptoTransform, ByVal b As Byte()) As Byte()
            Return t.TransformFinalBlock(b, 0, b.Length)
        End Function
    End Class

    ''' <summary>Bytes seen as UTF-8 text or as upper-case hex.</summary>
    Public Class Data
        Public Property Bytes As Byte() = New Byte() {}

        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String)
            Bytes = Encoding.UTF8.GetBytes(text)
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return Encoding.UTF8.GetString(Bytes)
            End Get
        End Property

        Public Property Hex As String
            Get
                Return ToHex()
            End Get
            Set(value As String)
                Bytes = Enumerable.Range(0, value.Length \ 2).Select(Function(i) Convert.ToByte(value.Substring(i * 2, 2), 16)).ToArray()
            End Set
        End Property

        Public Function ToHex() As String
            Return BitConverter.ToString(Bytes).Replace("-", "")
        End Function
    End Class

    ''' <summary>The trial start date as kept in the registry, each part encrypted to hex.</summary>
    Public Structure TrialDate
        Public Day As String
        Public Month As String
        Public Year As String
    End Structure

End Namespace
