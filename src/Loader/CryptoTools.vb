' Turns text into dash-grouped keys and checks them against the text. The text's MD5 hex is split
' into four-digit hex groups, each group gets a random multiple of a prime added, and the result
' is written in a 41-symbol alphabet. Verification reduces each group modulo the prime to get the
' hash back. The build and decode paths share the prime, the alphabet and the group width, so
' changing any of them breaks keys already issued.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

Namespace Loader
Module CryptoTools

    Private Const delim As Char = "-"c
    Private Const keyGroupLength As Long = 4
    Private Const version As String = "v1"
    ''' <summary>
    ''' Any prime above 65535 lets the modulo return a group unchanged. With the largest random
    ''' factor, 40*66047+65535=2707415 stays below 41^4=2825761, so a masked group always fits in
    ''' four symbols.
    ''' </summary>
    Private Const primeV1 As Long = 66047 ' nbr sequence length for v1 is 16^4=65536 because of 4 digit hex keygroups, 
    ' so we choose any prime slightly larger than that
    Private Const saleconfirmedprime As Long = 67141
    ''' <summary>
    ''' 41 symbols, so digits are base 41 and a symbol's value is its position; the dash delimiter
    ''' is outside the set.
    ''' </summary>
    Private numberVec As Char() = {"A"c, "B"c, "C"c, "D"c, "E"c, "F"c, "G"c, "H"c, "I"c, "J"c, "K"c, "L"c, "M"c, "N"c, "O"c, "P"c, "Q"c, "R"c, "S"c, "T"c, "U"c, "V"c,
                                   "W"c, "X"c, "Y"c, "Z"c, "a"c, "b"c, "c"c, "d"c, "e"c, "f"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c}

    Private prime As Long = primeV1
    Private rnd As New Random()
    Private md5Hash As MD5 = MD5.Create()

    'Debug code
    Public Sub Main(args As String())
        ' Builds four keys per sample text, each different because of the random masking, and
        ' prints the text, the key and the result. The empty text still hashes to 32 hex digits.
        Dim myTexts As String() = New String(5) {}
        myTexts(0) = "Hello World"
        myTexts(1) = "%^&*()test@mail.example"
        myTexts(2) = "anothertext"
        myTexts(3) = "12345someone@mail.exampleBRUMBRUM"
        myTexts(4) = ""
        myTexts(5) = "1"
        Dim myCarray As String() = New String(myTexts.Length - 1) {}
        Dim myOutput As String() = New String(myTexts.Length - 1) {}
        Dim representationHash As String() = New String(myTexts.Length - 1) {}
        Dim hashOk As Boolean() = New Boolean(myTexts.Length - 1) {}

        For i As Long = 0 To myTexts.Length - 1
            For r As Long = 1 To 4
                representationHash(i) = BuildActivationKey(myTexts(i))
                hashOk(i) = VerifyActivationKey(myTexts(i), representationHash(i))
                Console.WriteLine(myTexts(CInt(i)) + "," & representationHash(CInt(i)) & "," & hashOk(CInt(i)))
            Next
        Next

        Console.WriteLine("The hashes are not same.")
    End Sub

    ''' <summary>
    ''' Worked group: hex "1a2b" is 6699. With a random 3 it becomes 6699+3*66047=204840, written as
    ''' four base-41 symbols. 32 hex digits give 8 groups, 32 symbols, and 39 characters once
    ''' dashed.
    ''' </summary>
    Public Function BuildActivationKey(text As String) As String
        Dim retStr As String = ""
        Dim hexHash As String = GetMd5Hash(text)
        Dim subStr As Long
        For i As Long = 1 To hexHash.Length Step 4

            subStr = Int64.Parse(Mid(hexHash, CInt(i), 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            subStr += (rnd.Next(41) * prime)
            retStr += long2Char(subStr, 4)
        Next
        Return BeautifyString(retStr)
    End Function
    ''' <summary>
    ''' Same split without masking, so the result is fixed for a given text. 41^3=68921 exceeds
    ''' 65535, so three symbols per group suffice. The 24 symbols are then cut into six dash groups
    ''' of four, which do not line up with the three-symbol units.
    ''' </summary>
    Public Function BuildLocalIDKey(text As String) As String
        Dim retStr As String = ""
        Dim hexHash As String = GetMd5Hash(text)
        Dim subStr As Long
        For i As Long = 1 To hexHash.Length Step 4

            subStr = Int64.Parse(Mid(hexHash, CInt(i), 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            retStr += long2Char(subStr, 3)
        Next
        Return BeautifyString(retStr)
    End Function
    ''' <summary>
    ''' Reverses BuildActivationKey: dashes are stripped, each four-symbol block is read back in
    ''' base 41, and the modulo removes the random multiple, e.g. 204840 mod 66047 = 6699, padded to
    ''' "1A2B".
    ''' </summary>
    Private Function DecodeActivationKey(key As String) As String
        Dim retStr As String = ""
        Dim myinput As String = key
        Dim subStr As Long
        key = DeBeautifyString(key)

        For i As Long = 1 To key.Length Step 4

            subStr = char2Long(Mid(key, CInt(i), 4))
            subStr = subStr Mod prime
            retStr += LongToHex(subStr, CStr(4))
        Next
        Return retStr
    End Function
    ''' <summary>
    ''' Same decoding as DecodeActivationKey, but modulo saleconfirmedprime.
    ''' </summary>
    Private Function DecodeSaleConfirmedKey(key As String) As String
        Dim retStr As String = ""
        Dim myinput As String = key
        Dim subStr As Long
        key = DeBeautifyString(key)

        For i As Long = 1 To key.Length Step 4

            subStr = char2Long(Mid(key, CInt(i), 4))
            subStr = subStr Mod saleconfirmedprime
            retStr += LongToHex(subStr, CStr(4))
        Next
        Return retStr
    End Function
    Public Function VerifySaleConfirmedKey(text As String, key As String) As Boolean
        ' Both sides are upper-cased because LongToHex yields uppercase and GetMd5Hash lowercase.
        If DecodeSaleConfirmedKey(key).ToUpper() = GetMd5Hash(text).ToUpper() Then
            Return True
        End If
        Return False
    End Function
    Public Function VerifyActivationKey(text As String, key As String) As Boolean
        If DecodeActivationKey(key).ToUpper() = GetMd5Hash(text).ToUpper() Then
            Return True
        End If
        Return False
    End Function
    Public Function versionTest() As String
        Return version
    End Function

    ''' <summary>
    ''' Puts a dash after every four characters and drops the trailing one; the callers here always
    ''' pass a non-empty hash encoding.
    ''' </summary>
    Private Function BeautifyString(key As String) As String
        Dim ret As String = ""
        For i As Long = 1 To key.Length Step 4
            ret += Mid(key, CInt(i), 4) + delim
        Next
        Return Mid(ret, 1, ret.Length - 1)
    End Function
    ''' <summary>
    ''' Removes every dash, so a key typed with or without dashes decodes the same.
    ''' </summary>
    Private Function DeBeautifyString(key As String) As String
        Dim ret As String = ""
        For i As Long = 1 To key.Length
            If Mid(key, CInt(i), 1) <> delim Then
                ret += Mid(key, CInt(i), 1)
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Returns 32 lowercase hex digits of the MD5 of the text's UTF-8 bytes, using the shared
    ''' md5Hash instance.
    ''' </summary>
    Public Function GetMd5Hash(text As String) As String
        ' Convert the input string to a byte array and compute the hash. 
        Dim data As Byte() = md5Hash.ComputeHash(Encoding.UTF8.GetBytes(text))

        ' Create a new Stringbuilder to collect the bytes 
        ' and create a string.
        Dim sBuilder As New StringBuilder()
        Dim hex As [String]
        ' Loop through each byte of the hashed data  
        ' and format each one as a hexadecimal string. 
        For i As Integer = 0 To data.Length - 1
            hex = data(i).ToString("x2")
            hex = data(i).ToString()
            sBuilder.Append(data(i).ToString("x2"))
        Next i

        ' Return the hexadecimal string. 
        Return sBuilder.ToString()
    End Function

    ' Verify a hash against a string. 
    Private Function VerifyMd5Hash(md5Hash As MD5, input As String, hash As String) As Boolean
        ' Hash the input.     
        Dim hashOfInput As String = GetMd5Hash(input)

        ' Create a StringComparer an compare the hashes.
        Dim comparer As StringComparer = StringComparer.OrdinalIgnoreCase

        ' Ordinal and case-insensitive, so lowercase and uppercase hex match.
        If 0 = comparer.Compare(hashOfInput, hash) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Takes the remainder by 41 as the next symbol from the right, then left-pads with "A", the
    ''' zero symbol; 0 becomes all "A"s.
    ''' </summary>
    Private Function long2Char(nbr As Long, fillLength As Long) As String
        Dim retString As String = ""
        Dim nbrSystembase As Long = numberVec.Length
        While nbr > 0
            retString = CStr(numberVec(CInt((nbr Mod nbrSystembase)))) & retString
            nbr = nbr \ nbrSystembase
        End While
        While retString.Length < fillLength
            retString = CStr(numberVec(0)) & retString
        End While
        Return retString
    End Function
    ''' <summary>
    ''' Horner evaluation in base 41: each symbol multiplies the running total by 41 before its
    ''' value is added.
    ''' </summary>
    Private Function char2Long(key As String) As Long
        Dim nbrSystembase As Long = numberVec.Length
        Dim keyLength As Long = key.Length
        Dim retVal As Long = 0
        For i As Long = 1 To keyLength
            retVal *= nbrSystembase
            retVal += findChar(CChar(Mid(key, CInt(i), 1)))
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Hex gives uppercase digits without leading zeros, so values are padded to four, e.g. 255
    ''' becomes "00FF".
    ''' </summary>
    Private Function LongToHex(nbr As Long, fillLength As String) As String
        Dim retStr As String = Hex(nbr)
        While retStr.Length < fillLength
            retStr = "0" & retStr
        End While
        Return retStr
    End Function

    ''' <summary>
    ''' A character outside the alphabet counts as zero and decodes as if it were "A".
    ''' </summary>
    Private Function findChar(c As Char) As Long
        For i As Long = 0 To numberVec.Length - 1
            If numberVec(CInt(i)) = c Then
                Return i
            End If
        Next

        Return 0
    End Function

End Module
End Namespace
