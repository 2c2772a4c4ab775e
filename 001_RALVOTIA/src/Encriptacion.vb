Imports System.Security.Cryptography
Imports System.Text

Module Encriptacion

    Public Function EncriptarUser(ByVal Input As String, ByVal Usuario_F As String) As String

        Dim DESProvider As TripleDESCryptoServiceProvider
        Dim IVBytes As Byte()
        Dim DataBytes As Byte()

        IVBytes = ASCIIEncoding.ASCII.GetBytes(Usuario_F)
        DESProvider = New TripleDESCryptoServiceProvider
        DESProvider.Key = Convert.FromBase64String("EFcboWasXJ55jep8RATMm7JRfChyGNnn")
        DESProvider.IV = IVBytes
        DataBytes = UTF8Encoding.UTF8.GetBytes(Input)
        Dim Encrypt As ICryptoTransform = DESProvider.CreateEncryptor
        Return Convert.ToBase64String(Encrypt.TransformFinalBlock(DataBytes, 0, DataBytes.Length))

    End Function

    Public Function DesencriptarUser(ByVal Input As String, ByVal Usuario_F As String) As String

        Dim DESProvider As TripleDESCryptoServiceProvider
        Dim IVBytes As Byte()
        Dim DataBytes As Byte()

        Try
            IVBytes = ASCIIEncoding.ASCII.GetBytes(Usuario_F)
            DESProvider = New TripleDESCryptoServiceProvider
            DESProvider.Key = Convert.FromBase64String("EFcboWasXJ55jep8RATMm7JRfChyGNnn")
            DESProvider.IV = IVBytes
            DataBytes = Convert.FromBase64String(Input)
            Dim Decrypt As ICryptoTransform = DESProvider.CreateDecryptor
            Return UTF8Encoding.UTF8.GetString(Decrypt.TransformFinalBlock(DataBytes, 0, DataBytes.Length))
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Function Encriptar(ByVal Input As String) As String

        Dim DESProvider As TripleDESCryptoServiceProvider
        Dim IVBytes As Byte()
        Dim DataBytes As Byte()

        IVBytes = ASCIIEncoding.ASCII.GetBytes("IV8BYTES")
        DESProvider = New TripleDESCryptoServiceProvider
        DESProvider.Key = Convert.FromBase64String("4c3wOex2kkD+WaZynqaO/r+pVyRiLY9O")
        DESProvider.IV = IVBytes
        DataBytes = UTF8Encoding.UTF8.GetBytes(Input)
        Dim Encrypt As ICryptoTransform = DESProvider.CreateEncryptor

        Return Convert.ToBase64String(Encrypt.TransformFinalBlock(DataBytes, 0, DataBytes.Length))

    End Function

    Public Function Desencriptar(ByVal Input As String) As String

        Dim DESProvider As TripleDESCryptoServiceProvider
        Dim IVBytes As Byte()
        Dim DataBytes As Byte()

        Try
            IVBytes = ASCIIEncoding.ASCII.GetBytes("IV8BYTES")
            DESProvider = New TripleDESCryptoServiceProvider
            DESProvider.Key = Convert.FromBase64String("4c3wOex2kkD+WaZynqaO/r+pVyRiLY9O")
            DESProvider.IV = IVBytes
            DataBytes = Convert.FromBase64String(Input)
            Dim Decrypt As ICryptoTransform = DESProvider.CreateDecryptor
            Return UTF8Encoding.UTF8.GetString(Decrypt.TransformFinalBlock(DataBytes, 0, DataBytes.Length))
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Function EncTo64(ByVal Input As String) As String
        Dim DataBytes As Byte()

        DataBytes = Encoding.ASCII.GetBytes(Input)

        Return Convert.ToBase64String(DataBytes)
    End Function

    Public Function DesTo64(ByVal Input As String) As String
        Dim DataBytes As Byte()

        Try
            DataBytes = Convert.FromBase64String(Input)

            Return Encoding.ASCII.GetString(DataBytes)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function EncriptarSha256(ByVal Input As String) As String
        Dim builder As StringBuilder = New StringBuilder
        Dim hash = New SHA256CryptoServiceProvider
        Dim ByteSourceText() As Byte = Encoding.UTF8.GetBytes(Input)
        Dim ByteHash() As Byte = hash.ComputeHash(ByteSourceText)

        For index As Integer = 0 To ByteHash.Length - 1
            builder.Append(ByteHash(index).ToString("X2"))
        Next

        Return builder.ToString.ToLower
    End Function

End Module
