' Converts numbers between binary strings, hex strings, decimal values, bytes and bit arrays,
' emulates 32-bit shifts on Long values, and packs colours into one byte. All members are shared
' and keep no state, so they can be called in any order. Several build on each other: BinToDez
' reads its digits through BinToHex, BitsSwappen depends on DezToBin returning exactly eight
' characters, the colour packers shift with RightShift, and GetHexBytes parses its hex digits with
' HexToDez.
Namespace Converter

Public Class Binary


    Public Shared Function Bool2Bin(ByVal Value As Boolean) As String
        If Value = True Then
            Bool2Bin = "1"
        Else
            Bool2Bin = "0"
        End If
    End Function

    '******Wandelt eine Dezimalzahl in eine Binärzahl um (Bsp: 1 = 00000001) Bereich 0-255 (8 Bit)******
    Public Shared Function DezToBin(ByVal Dez As Integer) As String
        Dim Binary As String = ""
        Dim i As Int32
        If Dez >= 4294967296 Then
            MsgBox("Zahl ist größer als 32 Bit")
        Else
            Do
                ' Tests bit i of Dez; the loop stops once 2^i exceeds Dez, so 5 yields "101" and 0
                ' still yields one "0".
                If (Dez And CType(Math.Pow(2, i), Long)) Then
                    Binary = "1" & Binary
                Else
                    Binary = "0" & Binary
                End If
                i += 1
            Loop Until Math.Pow(2, i) > Dez
            ' Pads to eight characters and keeps only the rightmost eight, so bits above bit 7 are
            ' dropped.
            Binary = "00000000" & Binary
            Binary = Right(Binary, 8)
        End If
        Return Binary
    End Function
    '******Wandelt eine Binärzahl in eine Hexadezimalzahl um. Bsp.: 11111111 = FF******
    Public Shared Function BinToHex(ByVal getNumber As String) As String
        Dim HexNumber As String
        Dim No As Integer
        Dim Number As Integer
        Dim FullNibble As String
        Dim Halbbyte As String
        HexNumber = ""
        No = Len(getNumber)
        ' Rounds the length up to the next multiple of four, adding a whole zero nibble when the
        ' length already divides by four, so "11111111" is padded to twelve digits and returns
        ' "0FF".
        No = Int(No / 4 + 1) * 4
        getNumber = Right(StrDup(No, "0") + getNumber, No)
        For Number = 1 To No Step 4
            FullNibble = Mid$(getNumber, Number, 4)
            Select Case FullNibble
                Case "0000" : Halbbyte = "0"
                Case "0001" : Halbbyte = "1"
                Case "0010" : Halbbyte = "2"
                Case "0011" : Halbbyte = "3"
                Case "0100" : Halbbyte = "4"
                Case "0101" : Halbbyte = "5"
                Case "0110" : Halbbyte = "6"
                Case "0111" : Halbbyte = "7"
                Case "1000" : Halbbyte = "8"
                Case "1001" : Halbbyte = "9"
                Case "1010" : Halbbyte = "A"
                Case "1011" : Halbbyte = "B"
                Case "1100" : Halbbyte = "C"
                Case "1101" : Halbbyte = "D"
                Case "1110" : Halbbyte = "E"
                Case "1111" : Halbbyte = "F"
                ' A group containing anything other than 0 or 1 adds no hex digit.
                Case Else : Halbbyte = ""
            End Select
            HexNumber = HexNumber & Halbbyte
        Next Number
        BinToHex = HexNumber
    End Function
    '******Wandelt eine Binärzahl in eine Dezimalzahl um. Bsp.: 00000100 = 4******
    Public Shared Function BinToDez(ByVal BinaryNumber As String) As Long
        ' Sign handling is on by default here, so "11111111" gives -1 rather than 255.
        BinToDez = BinToDez(BinaryNumber, True)
    End Function

    Public Shared Function BinToDez(ByVal BinaryNumber As String, ByVal UseSign As Boolean) As Long
        Dim I As Integer
        Dim Binary As String
        Binary = ""
        ' A leading 0 or an unsigned read takes the value straight from the hex digits.
        If Left(BinaryNumber, 1) = "0" Or UseSign = False Then
            BinToDez = CLng(Val("&H" + BinToHex(BinaryNumber)))

        Else
            For I = 1 To Len(BinaryNumber)
                If Mid(BinaryNumber, I, 1) = "1" Then
                    Binary = Binary & "0"
                Else
                    Binary = Binary & "1"
                End If
            Next I
            ' Two's complement: invert every bit, read the result as positive, then negate and
            ' subtract one; "11111100" inverts to "00000011" = 3, giving -4.
            BinToDez = -(BinToDez(Binary) + 1)
        End If
    End Function
    '******Wandelt eine Hexadezimalzahl in eine Dezimalzahl um. Bsp.: FF = 255******
    Public Shared Function HexToDez(ByVal HexValue As String) As Long
        ' Any conversion error leaves the function's default result of 0.
        On Error Resume Next

        ' Accepts "0x", "&H" or bare hex digits, so "0xFF", "&HFF" and "FF" all give 255.
        If UCase(Left(HexValue, 2)) = "0X" Then
            HexToDez = CLng(Val("&H" & Mid(HexValue, 3)))
        ElseIf UCase(Left(HexValue, 2)) <> "&H" Then
            HexToDez = CLng(Val("&H" & HexValue))
        Else
            HexToDez = CLng(Val(HexValue))
        End If
    End Function

    Public Shared Function GetHex(ByVal ByteWert As Byte) As String
        Dim Hexdata As String
        Hexdata = Hex(ByteWert)
        ' Pads to two digits so every byte prints with the same width, e.g. 10 becomes "0A".
        If Len(Hexdata) = 1 Then
            Hexdata = "0" + Hexdata
        End If
        GetHex = Hexdata
    End Function

    'Spiegelt die Bits eines Bytes Bsp: 00010001 -> 10001000
    Public Shared Function BitsSwappen(ByVal Dezimal As Byte) As Byte
        Dim Binary As String
        Dim RBinary As String
        Dim ReturnValue As Byte
        Dim i As Int32
        Dim i2 As Integer
        Binary = DezToBin(Dezimal)
        RBinary = ""
        For i = 8 To 1 Step -1
            RBinary = RBinary + Mid(Binary, i, 1)
        Next i
        i2 = 0
        ReturnValue = 0
        For i = 8 To 1 Step -1
            ' Mid returns a one-character string that is converted implicitly for the
            ' multiplication; the digit at position i gets weight 2^(8-i), so 00010001 becomes
            ' 136.
            ReturnValue += Mid(RBinary, i, 1) * Math.Pow(2, i2)
            i2 += 1
        Next i
        Return ReturnValue
    End Function

    Public Shared Function ByteToBitArray(ByVal Value As Byte) As BitArray
        ' In the BitArray, index 0 holds the byte's least significant bit.
        Return New BitArray(New Byte() {Value})
    End Function

    Public Shared Function ByteToSByte(ByVal bData As Byte) As Int16
        If bData >= 128 Then
            ' Reads the byte as signed 8-bit: 200 becomes -(255 - 200 + 1) = -56.
            Return CShort(-(Byte.MaxValue - CShort(bData) + 1))
        Else
            Return CShort(bData)
        End If
    End Function


    'Dreht die Reihenfolge der Bytes um. Notwendig um von Intel zu Siemens Speicherwerten zu kommen.
    Public Shared Function InvertBytes(ByVal ArrBytes As Byte()) As Integer
        ' Array.Reverse works in place, so the caller's array is reversed as well.
        Array.Reverse(ArrBytes)
        Select Case ArrBytes.Length
            Case 1
                Return ArrBytes(0)
            Case 2
                ' On a little-endian host, {&H01, &H02} reversed to {&H02, &H01} reads as &H0102 =
                ' 258, and negative 16-bit results stay negative.
                Return BitConverter.ToInt16(ArrBytes, 0)
            Case 4
                Return BitConverter.ToInt32(ArrBytes, 0)
            Case Else
                ' Lengths other than 1, 2 and 4 return 0.
                Return 0
        End Select

    End Function

#Region "BitShift"
    Public Shared Function LeftShift(ByVal Value As Long, ByVal Shift As Integer) As Long
        Dim OnBits As Long()
        OnBits = MakeOnBits()
        ' When the bit that will land in position 31 is set, it is masked off before multiplying
        ' and then ORed back in as &H80000000, so the result mirrors a signed 32-bit value.
        If Value And CType(Math.Pow(2, 31 - Shift), Long) Then
            ' OnBits(n) keeps bits 0 through n, so Shift decides how many low bits survive.
            Return CLng((Value And OnBits(31 - (Shift + 1))) * Math.Pow(2, Shift)) Or &H80000000
        Else
            Return CLng((Value And OnBits(31 - Shift)) * Math.Pow(2, Shift))
        End If
    End Function

    Public Shared Function RightShift(ByVal Value As Long, ByVal Shift As Integer) As Long
        Dim HighBits As Long
        Dim OnBits As Long()
        OnBits = MakeOnBits()
        If Value And &H80000000 Then
            HighBits = &H40000000
        Else
            HighBits = 0
        End If
        ' Clears bit 31 before dividing, so the old sign bit does not spread into the result.
        RightShift = (Value And &H7FFFFFFE) \ CType(Math.Pow(2, Shift), Long)
        ' Puts a set bit 31 back at position 31-Shift, since &H40000000 \ 2^(Shift-1) =
        ' 2^(31-Shift); the result is a zero-filling right shift, e.g. &HFF00 shifted by 8 gives
        ' &HFF.
        RightShift = RightShift Or (HighBits \ CType((Math.Pow(2, (Shift - 1))), Int64))
    End Function

    Private Shared Function MakeOnBits() As Long()
        Dim Vals(0 To 31) As Long
        Dim I As Integer
        Dim Bitval As Long = 0
        For I = 0 To 30
            Bitval = CLng(Bitval + Math.Pow(2, I))
            Vals(I) = Bitval
        Next
        ' The Integer literal &H80000000 is negative, so this sum is -1, with every bit set.
        Vals(31) = Bitval + &H80000000
        Return Vals
    End Function
#End Region

#Region "Transferfunktionen"
    'Wandelt einen ARGB-Farbwert in einen 8-Bit Farbwert um.
    Public Shared Function ArgbColorTo8Bit(ByVal ArgbColor As Int32) As Byte
        ' Takes the lowest byte as Red, the next as Green and the third as Blue.
        Dim Red As Int32 = ArgbColor And &HFF
        ArgbColor = RightShift(ArgbColor, 8)
        Dim Green As Int32 = ArgbColor And &HFF
        ArgbColor = RightShift(ArgbColor, 8)
        Dim Blue As Int32 = ArgbColor And &HFF
        Blue = Blue And &HE0
        Green = RightShift(Green And &HE0, 3)
        Red = RightShift(Red And &HC0, 6)
        ' Layout is Blue's top 3 bits in bits 7-5, Green's top 3 in bits 4-2 and Red's top 2 in
        ' bits 1-0; &H00FFFFFF gives &HFF.
        ArgbColor = Green Or Red Or Blue
        Return CByte(ArgbColor)
    End Function

    'Wandelt RGB Werte in einen 8-Bit Wert um.
    Public Shared Function ArgbColorTo8Bit(ByVal r As Int32, ByVal g As Int32, ByVal b As Int32) As Byte
        ' Values above 255 fill their whole field and values of 0 or less give 0. Here r takes the
        ' high bits, so r=255, g=128, b=64 gives E0 | 10 | 01 = &HF1.
        If r > 255 Then
            r = &HE0
        ElseIf r > 0 Then
            r = r And &HE0
        Else
            r = 0
        End If
        If g > 255 Then
            g = &H1C
        ElseIf g > 0 Then
            g = RightShift(g And &HE0, 3)
        Else
            g = 0
        End If
        If b > 255 Then
            b = &H3
        ElseIf b > 0 Then
            b = RightShift(b And &HC0, 6)
        Else
            b = 0
        End If
        r = r Or g Or b
        Return CByte(r)
    End Function

    Public Shared Function GetHexBytes(ByVal DezValue As Int64, ByVal ByteNumber As Integer, Optional ByVal SwitchMSB As Boolean = False) As Byte
        If DezValue > 65535 Then
            DezValue = 65535
        End If
        If DezValue < 0 Then
            DezValue = 0
        End If
        If SwitchMSB Then
            ' Toggles bit 15: a value below 32768 gains it, and for a larger value Right(…, 4)
            ' drops the carry, e.g. 40000 becomes 7232.
            DezValue += 32768
        End If
        Dim BinString As String
        BinString = Hex(DezValue)
        BinString = "0000" & BinString
        BinString = Right(BinString, 4)
        ' Byte 1 is the low byte and byte 2 the high byte, so 4660 (&H1234) gives 52 and 18; any
        ' other ByteNumber gives 0.
        If ByteNumber = 1 Then
            Return HexToDez(Right(BinString, 2))
        ElseIf ByteNumber = 2 Then
            Return HexToDez(Left(BinString, 2))
        End If
        Return 0
    End Function

    Public Shared Function HexStringToByteArray(ByVal aHex As String) As Byte()
        If (String.IsNullOrEmpty(aHex)) Then
            Return New Byte(-1) {}
        End If

        Dim lStrLen As Integer = aHex.Length()
        If (lStrLen - ((lStrLen \ 2) * 2) <> 0) Then
            Throw New Exception("Hex string cannot have an odd number of digits.")
        End If

        Dim rc() As Char = aHex.ToCharArray()
        Dim retVal(((lStrLen >> 1) - 1)) As Byte
        Dim lNdx As Integer = 0
        Dim lNdx2 As Integer
        Dim lCh1 As Integer
        Dim lCh2 As Integer
        While (lNdx < retVal.Length)
            lNdx2 = lNdx << 1
            lCh1 = AscW(rc(lNdx2))
            lCh2 = AscW(rc(lNdx2 + 1))
            ' Subtracts 48 for digits, 55 for A-F and 87 for a-f, so "A" and "a" both map to 10.
            lCh1 -= IIf(lCh1 < 58, 48, IIf(lCh1 < 97, 55, 87))
            lCh2 -= IIf(lCh2 < 58, 48, IIf(lCh2 < 97, 55, 87))
            lCh1 <<= 4
            ' The high nibble is shifted into bits 7-4, so "1F" becomes 16 + 15 = 31.
            retVal(lNdx) = CByte(lCh1 + lCh2)
            lNdx += 1
        End While
        Return retVal
    End Function

#End Region
End Class

End Namespace
