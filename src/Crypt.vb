''' <summary>
''' Performs a modular-exponentiation key agreement and encrypts with a Rijndael cipher keyed from
''' its result. GetPrime, GetPrivateKey and GetPublicKey give the modulus, a random exponent and the
''' value to send. GetShareKey combines the peer's value with the local exponent into an uppercase
''' hex string, and SetShareKey turns that string into the key of the shared m_RijndaelManaged
''' instance. Encode and Decode use that instance, so SetShareKey must come first for both ends to
''' agree.
''' </summary>
Public Class Crypt
    Private m_RijndaelManaged As System.Security.Cryptography.RijndaelManaged


    Public Sub New()
        Me.m_RijndaelManaged = New System.Security.Cryptography.RijndaelManaged
        ' With zero padding, Encode rounds its output up to whole 16-byte blocks and Decode keeps
        ' those trailing zeros, so callers must track the true length.
        Me.m_RijndaelManaged.Mode = Security.Cryptography.CipherMode.ECB
        Me.m_RijndaelManaged.Padding = Security.Cryptography.PaddingMode.Zeros

    End Sub

    Public Function ByteArray2Text(ByVal B() As Byte) As String

        Dim t As System.Text.StringBuilder
        t = New System.Text.StringBuilder
        For i As Integer = 0 To B.Length - 1
            t.AppendFormat("{0:X2}", B(i))
        Next

        Return t.ToString
    End Function

    ''' <summary>
    ''' Reverses ByteArray2Text, so "0AFF" gives {&amp;H0A, &amp;HFF}; an odd last character is
    ''' ignored, and a non-hex pair makes CByte throw.
    ''' </summary>
    Public Function Text2ByteArray(ByVal t As String) As Byte()
        Dim B() As Byte = {}
        ReDim B(Len(t) \ 2 - 1)
        For i As Integer = 0 To Len(t) \ 2 - 1
            B(i) = CByte("&H" & (t.Substring(i * 2, 2)))
        Next
        Return B
    End Function

    Public Function GetPrime() As System.Numerics.BigInteger
        Dim Pr() As Byte = {&H0, &HF9, &H39, &HFE, &HE9, &H20, &H9A, &H68, &HF2, &H4C, _
          &H43, &H49, &HE1, &HC2, &H8E, &HE2, &H31, &H7A, &HEC, &H6F, _
          &HBD, &H16, &H80, &HF7, &H1D, &H14, &HA0, &HB3, &H76, &HC, _
          &H62, &H5, &HBC, &H52, &HE6, &H50, &HBF, &H35, &H15, &H3C, _
          &HAD, &H67, &H1B, &HBE, &H1D, &HA1, &H63, &H3D, &H63, &HE3, _
          &HB2, &H1F, &H1D, &HA0, &H2A, &HF4, &H42, &HFD, &HF6, &H2, _
          &HB3, &HBE, &HBA, &H9, &HFC, &HBE, &H9, &H13, &H66, &H8F, _
          &H4B, &H86, &H1E, &H14, &HD7, &HA1, &H91, &H49, &HA9, &HD2, _
          &H44, &H7, &H38, &H5F, &H30, &HB7, &H84, &H48, &H9F, &H5E, _
          &H29, &H3E, &H1D, &HD7, &HF4, &H72, &H56, &H12, &HD0, &H1F, _
          &HEA, &HED, &H7, &H2D, &H68, &H79, &HCE, &H2B, &H3F, &H59, _
          &H21, &H9E, &HDF, &H72, &HB1, &H5C, &H5B, &H35, &H63, &H5, _
          &H42, &H72, &H3, &HF1, &H12, &H17, &H5D, &HBC, &HFD}
        ' The table is written most-significant byte first with a leading zero. Reversing it suits
        ' BigInteger's little-endian reading, and that zero then becomes the top byte, which keeps
        ' the value positive.
        Array.Reverse(Pr)

        Return New System.Numerics.BigInteger(Pr)
    End Function

    Public Function GetPrivateKey() As System.Numerics.BigInteger
        Dim Rng As System.Security.Cryptography.RNGCryptoServiceProvider = New System.Security.Cryptography.RNGCryptoServiceProvider
        Dim PrivateKey(15) As Byte
        Rng.GetBytes(PrivateKey)
        ' Growing the array to 17 bytes adds a zero top byte, so the result is always a
        ' non-negative 128-bit random number.
        ReDim Preserve PrivateKey(16)
        Return New System.Numerics.BigInteger(PrivateKey)
    End Function

    Public Function GetPublicKey(ByVal Generator As System.Numerics.BigInteger, ByVal PrivateKey As System.Numerics.BigInteger, ByVal Prime As System.Numerics.BigInteger) As System.Numerics.BigInteger
        Return System.Numerics.BigInteger.ModPow(Generator, PrivateKey, Prime)
    End Function

    Public Function GetShareKey(ByVal ClientPublicKey As System.Numerics.BigInteger, ByVal ServerPrivateKey As System.Numerics.BigInteger, ByVal Prime As System.Numerics.BigInteger) As String
        Dim ShareKey() As Byte = System.Numerics.BigInteger.ModPow(ClientPublicKey, ServerPrivateKey, Prime).ToByteArray
        ' ToByteArray may add a zero byte only to mark the value positive. Dropping it before
        ' reversing to big-endian keeps a leading "00" out of the hex.
        If ShareKey(ShareKey.Length - 1) = 0 Then
            ReDim Preserve ShareKey(ShareKey.Length - 2)
        End If
        Array.Reverse(ShareKey)

        Return Me.ByteArray2Text(ShareKey)

    End Function

    ''' <summary>
    ''' Uses only the first 32 characters, which must exist or Chars throws. Letters A to F become
    ''' digits 1 to 6, so "A0F3" parses as "1063" and gives bytes {&amp;H10, &amp;H63}, within a
    ''' 16-byte key.
    ''' </summary>
    Public Sub SetShareKey(ByVal ShareKey As String)

        Dim M1 As System.Text.StringBuilder
        M1 = New System.Text.StringBuilder(32)
        For i As Integer = 0 To 31
            If ShareKey.Chars(i) = "A" Then
                M1.Append("1")
            ElseIf ShareKey.Chars(i) = "B" Then
                M1.Append("2")
            ElseIf ShareKey.Chars(i) = "C" Then
                M1.Append("3")
            ElseIf ShareKey.Chars(i) = "D" Then
                M1.Append("4")
            ElseIf ShareKey.Chars(i) = "E" Then
                M1.Append("5")
            ElseIf ShareKey.Chars(i) = "F" Then
                M1.Append("6")
            Else
                M1.Append(ShareKey.Chars(i))
            End If

        Next

        Me.m_RijndaelManaged.Key = Me.Text2ByteArray(M1.ToString)
    End Sub

    Public Function GetRijndaelKey() As String
        Return ByteArray2Text(m_RijndaelManaged.Key)
    End Function
    Public Function Encode(ByVal b() As Byte, ByVal Start As Integer, ByVal Length As Integer) As Byte()
        Dim Trans As Security.Cryptography.ICryptoTransform
        Trans = m_RijndaelManaged.CreateEncryptor
        Return Trans.TransformFinalBlock(b, Start, Length)

    End Function

    Public Function Decode(ByVal b() As Byte, ByVal Start As Integer, ByVal Length As Integer) As Byte()
        Dim Trans As Security.Cryptography.ICryptoTransform
        Trans = m_RijndaelManaged.CreateDecryptor

        Return Trans.TransformFinalBlock(b, Start, Length)

    End Function
End Class
