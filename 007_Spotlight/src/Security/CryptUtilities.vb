Option Explicit On
Option Strict On
Option Compare Binary

Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.ComponentModel

Namespace Security
Public NotInheritable Class CryptUtilities

  '''Pure code below this line'''
  Public Shared Function RC4EncryptDecrypt(ByVal InputString As String, ByVal SecretKey As String) As String
    ' RC4: a 256-entry permutation is shuffled by the key, then each input character is XORed with
    ' the next keystream byte. Running the function again with the same key restores the input, so
    ' one function serves both encryption and decryption.
    Dim RC4Box(255) As Byte
    Dim RC4Key(255) As Byte
    Dim InputLen As Integer
    Dim N As Integer
    Dim J As Integer
    Dim Temp As Byte
    Dim T As Integer
    Dim c2 As Byte
    Dim Cipher As String
    Dim KeyLen As Integer
    Dim p As Integer

    'Initialize RC4Box
    For N = 0 To 255
      RC4Box(N) = CByte(N)
    Next N

    'Initialize RC4Key
    KeyLen = Len(SecretKey)
    J = 1
    For N = 0 To 255
      If J > KeyLen Then J = 1
      ' The key is repeated to fill 256 bytes; for example, key "ab" gives a,b,a,b,... SecretKey
      ' must not be empty, because Asc of an empty Mid result throws, and each character code must
      ' fit in a Byte.
      RC4Key(N) = CByte(Asc(Mid(SecretKey, J, 1)))
      J = J + 1
    Next N

    'Create the key
    J = 0
    For N = 0 To 255
      ' Key scheduling: J moves through the box driven by box and key values, and the swaps make
      ' the final permutation depend on the key.
      J = (J + RC4Box(N) + RC4Key(N)) Mod 256
      Temp = RC4Box(N)
      RC4Box(N) = RC4Box(J)
      RC4Box(J) = Temp
    Next N

    N = 0
    J = 0
    InputLen = Len(InputString)


    'Launch Decryption
    For p = 1 To InputLen
      N = (N + 1) Mod 256
      J = (J + RC4Box(N)) Mod 256
      Temp = RC4Box(N)
      RC4Box(N) = RC4Box(J)
      RC4Box(J) = Temp
      ' CInt widens before the addition. Byte + Byte stays Byte in VB and would overflow, since
      ' the sum can reach 510.
      T = (CInt(RC4Box(N)) + RC4Box(J)) Mod 256
      c2 = RC4Box(T)
      ' Cipher starts as Nothing, which VB concatenation treats as empty, so empty input returns
      ' Nothing rather than "".
      Cipher = Cipher & Chr(Asc(Mid(InputString, p, 1)) Xor c2)
    Next p


    RC4EncryptDecrypt = Cipher

  End Function


  Public Shared Function EncryptString(ByVal InputString As String, ByVal SecretKey As String) As String
    Dim Cipher As String
    Cipher = ""
    Try
      Cipher = RC4EncryptDecrypt(InputString, SecretKey)
      ' Hex encoding turns the raw cipher characters, which can be control or high codes, into two
      ' printable digits each.
      Cipher = StringToHex(Cipher)
    Catch SystemException As System.Exception
      Throw New System.Exception(SystemException.ToString)
    End Try
    EncryptString = Cipher
  End Function


  Public Shared Function DecryptString(ByVal InputString As String, ByVal SecretKey As String) As String
    Dim Plain As String
    Plain = ""
    Try
      ' This reverses EncryptString: hex goes back to characters, then the same RC4 pass runs with
      ' the same key.
      Plain = HexToString(InputString)
      Plain = RC4EncryptDecrypt(Plain, SecretKey)
    Catch SystemException As System.Exception
      Throw New System.Exception(SystemException.ToString)
    End Try
    DecryptString = Plain
  End Function


  Public Shared Function ArrayToHex(ByVal ArrayToConvert() As Byte) As String

    Dim N As Integer
    Dim T As String
    Dim Temp As String
    T = ""

    Try
      For N = 0 To UBound(ArrayToConvert)
        Temp = Hex(ArrayToConvert(N))
        ' Hex drops leading zeros, so single digits are padded; for example, byte 10 gives "A",
        ' which becomes "0A".
        If Len(Temp) = 1 Then
          Temp = "0" & Temp
        End If
        T = T & Temp
      Next N
    Catch SystemException As System.Exception
      Throw New System.Exception(SystemException.ToString)
    End Try

    ArrayToHex = T

  End Function

  Public Shared Function StringToHex(ByVal SourceString As String) As String

    Dim N As Integer
    Dim Temp As String
    Dim SourceToByte As String
    SourceToByte = ""

    Try
      For N = 1 To Len(SourceString)
        ' For example, "A" has code 65 and gives "41", while code 7 gives "7", which is padded to
        ' "07".
        Temp = Hex(Asc(Mid(SourceString, N, 1)))
        If Len(Temp) = 1 Then
          Temp = "0" & Temp
        End If
        SourceToByte = SourceToByte & Temp
      Next N
    Catch SystemException As System.Exception
      Throw New System.Exception(SystemException.ToString)
    End Try

    StringToHex = SourceToByte

  End Function

  Public Shared Function HexToString(ByVal SourceString As String) As String
    Dim ByteToConvert As Byte
    Dim N As Integer
    Dim RetStr As String
    RetStr = ""

    Try
      ' Each pair of hex digits becomes one character; for example, "4142" gives "AB". Empty input
      ' gives CInt(-1), so the loop never runs. For odd lengths CInt rounds half to even: length 5
      ' gives 2, so a third pass reads the lone last digit, while length 3 gives 0 and that digit
      ' is ignored.
      For N = 0 To CInt((Len(SourceString) / 2) - 1)
        ByteToConvert = CByte(Val("&H" & Mid(SourceString, ((N * 2) + 1), 2)))
        RetStr = RetStr & Chr(CInt(ByteToConvert))
      Next
    Catch SystemException As System.Exception
      Throw New System.Exception(SystemException.ToString)
    End Try

    HexToString = RetStr

  End Function

  Public Shared Sub HexToArray(ByVal SourceString As String, ByRef DestinationArray() As Byte)
    Dim N As Integer
    Dim OriginalStringLength As Integer
    OriginalStringLength = Len(SourceString)

    ' A six-character string gives a 3-byte array. Empty input gives upper bound -1, which is a
    ' zero-length array.
    ReDim DestinationArray(CInt(OriginalStringLength / 2) - 1)
    Try
      For N = 0 To CInt((OriginalStringLength / 2) - 1)
        DestinationArray(N) = CByte(Val("&H" & Mid(SourceString, ((N * 2) + 1), 2)))
      Next N
    Catch SystemException As System.Exception
      Throw New System.Exception(SystemException.ToString)
    End Try
  End Sub

  Public Shared Function IsEncrypted(ByVal EncryptedString As String) As Boolean
    Dim N As Integer
    Dim T As Boolean
    Dim RetVal As Boolean
    RetVal = False
    Try
      ' Empty or all-space input returns False through the function's default return value.
      If EncryptedString.Trim.Length = 0 Then Exit Function
      For N = 0 To EncryptedString.Length - 1
        ' Returns True as soon as any character falls outside codes 48 to 122 ("0" to "z"). Hex
        ' text stays inside that range, so "3F0A" gives False, while any string containing a space
        ' gives True.
        T = (Asc(EncryptedString.Substring(N, 1)) < 48 Or Asc(EncryptedString.Substring(N, 1)) > 122)
        If T = True Then
          Exit For
        End If
      Next N
      RetVal = T
    Catch SystemException As System.Exception
      Throw New System.Exception(SystemException.ToString)
    End Try
    IsEncrypted = RetVal
  End Function


  '''Pure code below this line'''
  Public Shared Function EncryptString(ByVal InputString As String, ByVal SecretKey As String, ByVal IVString As String) As String

    Dim PureKey As New RijndaelManaged()
    Dim PureHash As New MD5CryptoServiceProvider()
    Dim FinalHash As New SHA1CryptoServiceProvider()
    Dim UnencryptedArray() As Byte

    UnencryptedArray = Encoding.UTF8.GetBytes(InputString)


    Try

      ' MD5 yields 16 bytes, so the key is 128 bits and the IV fills the 16-byte block.
      ' DecryptString must derive them the same way. With the class's default PKCS7 padding, 5
      ' input bytes encrypt to one 16-byte block, which is 32 hex characters.
      PureKey.Key = PureHash.ComputeHash(Encoding.ASCII.GetBytes(SecretKey))
      PureKey.IV = PureHash.ComputeHash(Encoding.ASCII.GetBytes(IVString))
      PureKey.Mode = CipherMode.CBC

      Dim MemStream As New System.IO.MemoryStream()
      Dim CryptoTransform As New CryptoStream(MemStream, PureKey.CreateEncryptor(), CryptoStreamMode.Write)

      CryptoTransform.Write(UnencryptedArray, 0, UnencryptedArray.Length)
      ' FlushFinalBlock writes the padded last block; without it, MemStream would lack the final
      ' block.
      CryptoTransform.FlushFinalBlock()

      Dim SBuilder As New StringBuilder()

      Dim BytesArr() As Byte = MemStream.ToArray()
      Dim N As Integer

      For N = 0 To UBound(BytesArr)
        ' "{0:X2}" writes two uppercase hex digits per byte, which is the format DecryptString
        ' parses back.
        SBuilder.AppendFormat("{0:X2}", BytesArr(N))
      Next N


      Return SBuilder.ToString()


    Catch SystemException As System.Exception
      Throw New System.Exception(SystemException.ToString)
    End Try

  End Function


  Public Shared Function DecryptString(ByVal InputString As String, ByVal SecretKey As String, ByVal IVString As String) As String


    Dim PureKey As New RijndaelManaged()
    Dim PureHash As New MD5CryptoServiceProvider()
    Dim UnencryptedArray() As Byte

    ' Key and IV are derived before the Try, so failures here propagate without being rewrapped.
    PureKey.Key = PureHash.ComputeHash(Encoding.ASCII.GetBytes(SecretKey))
    PureKey.IV = PureHash.ComputeHash(Encoding.ASCII.GetBytes(IVString))
    PureKey.Mode = CipherMode.CBC

    ReDim UnencryptedArray(CInt((InputString.Length / 2) - 1))

    Try

      ' Each pair of hex digits becomes one byte. Convert.ToInt32 with base 16 accepts either
      ' letter case; for example, "3f" gives 63.
      For N As Integer = 0 To CInt(InputString.Length / 2 - 1)

        'Convert the hex string to an integer.  This is made easy by the 
        'System.Convert class (Cool!)
        Dim MyInt As Integer = Convert.ToInt32(InputString.Substring(N * 2, 2), 16)
        Dim MyBinary As New System.ComponentModel.ByteConverter
        UnencryptedArray(N) = 0
        UnencryptedArray(N) = CType(MyBinary.ConvertTo(MyInt, GetType(Byte)), Byte)

        'The System.ComponentModel.ByteConverter class allows you to perform
        'type conversions using collections (see the MSDN article here:
        'http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cpref/html/frlrfSystemComponentModelByteConverterClassTopic.asp)

      Next

      Dim MemStream As New System.IO.MemoryStream()
      Dim CryptoTransform As New CryptoStream(MemStream, PureKey.CreateDecryptor(), CryptoStreamMode.Write)

      CryptoTransform.Write(UnencryptedArray, 0, UnencryptedArray.Length)
      ' FlushFinalBlock strips the PKCS7 padding. A wrong key or IV typically fails here with a
      ' padding error, which is rewrapped below.
      CryptoTransform.FlushFinalBlock()

      ' EncryptString encoded the text as UTF-8.
      Return Encoding.UTF8.GetString(MemStream.ToArray())

    Catch SystemException As System.Exception
      Throw New System.Exception(SystemException.ToString)
    End Try

  End Function

End Class
End Namespace
