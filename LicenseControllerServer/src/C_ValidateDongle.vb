Imports System.Text
Imports prjBridgeKey

''' <summary>
''' Checks a SuperPro dongle through prjBridgeKey. validateDongle finds the unit, sends a query
''' built from SetKey to CellAddress through GetQuery, matches the converted reply against a fixed
''' list, then checks a flag cell and a custom string read from the dongle. CellAddress and SetKey
''' must be set before validateDongle runs, because GetQuery reads them.
''' </summary>
Public Class C_ValidateDongle

#Region "Initialization"
    ''' <summary>
    ''' One Superpro instance serves every call, so the unit found in validateDongle is the one
    ''' GetQuery and ReadCustomValue then use.
    ''' </summary>
    Dim oSuperPro As New Superpro

    Dim arrExitingString As String() = _
{"EXISTING_VALUE_1", "EXISTING_VALUE_2", "EXISTING_VALUE_3", "EXISTING_VALUE_4", "EXISTING_VALUE_5"}

    ''' <summary>
    ''' A query reply passes only if it exactly equals one of these strings.
    ''' </summary>
    Dim arrResponseString As String() = _
{"RESPONSE_VALUE_1", "RESPONSE_VALUE_2", "RESPONSE_VALUE_3", "RESPONSE_VALUE_4", "RESPONSE_VALUE_5"}

    Private m_cellAddress As Integer
    Private m_Key As String = ""

    Public Const VALIDDATA_LENGTH As Integer = 4

#End Region

#Region "Convert to Hex"

    ''' <summary>
    ''' Emits hex digits least significant first and pads with '0' up to length digits, so 58 gives
    ''' 'A3' and 5 gives '50'. ConvertResponse swaps each pair back into normal order.
    ''' </summary>
    Public Function IntToHex(ByVal decValue As Integer, ByVal length As Short) As String

        Dim iLoop1 As Integer
        Dim remainder As Integer
        Dim newdata As Char
        Dim IntToHexstr As StringBuilder
        IntToHexstr = New StringBuilder

        remainder = decValue
        iLoop1 = 0
        ' Keeps going while value remains or fewer than length digits are written, so 0 with
        ' length 2 still yields '00'.
        Do While remainder > 0 Or iLoop1 < length
            If remainder Mod 16 <= 9 Then
                newdata = Chr(remainder Mod 16 + 48) '48 is the ASCII of 0
            Else
                newdata = Chr(remainder Mod 16 + 55)  '55 + 10 is the ASCII of A
            End If

            IntToHexstr.Append(newdata)
            remainder = remainder \ 16
            iLoop1 = iLoop1 + 1

        Loop

        IntToHex = IntToHexstr.ToString

    End Function

#End Region

#Region "Convert Response"

    ''' <summary>
    ''' Turns reply bytes into an uppercase hex string, two digits per byte, then drops a trailing
    ''' run of zeros from long replies.
    ''' </summary>
    Public Function ConvertResponse(ByRef charString() As Byte) As String

        Dim i, j, k As Short
        Dim outpostion As Short
        Dim BoolonlyZero As Boolean
        Dim outchar As StringBuilder
        Dim outData As StringBuilder
        Dim strlength As Short
        outData = New StringBuilder
        outchar = New StringBuilder

        strlength = charString.Length - 1

        For i = 0 To strlength
            outData.Append(IntToHex(charString(i), 2))
        Next i

        ' Undoes IntToHex's reversed order pair by pair: bytes 58 and 5 give 'A350', which becomes
        ' '3A05'.
        For j = 0 To outData.Length - 1 Step 2
            outchar.Append(outData(j + 1))
            outchar.Append(outData(j))
        Next j


        ' From 40 to 64 digits the check starts at Length-32, beyond that at the midpoint. For
        ' example, 48 digits starts at 16, and if digits 16 to 47 are all '0' they are removed,
        ' leaving 16.
        If outchar.Length >= 40 Then
            If outchar.Length <= 64 Then
                outpostion = outchar.Length - 32
            Else
                outpostion = outchar.Length / 2
            End If

            BoolonlyZero = True

            For k = outpostion To outchar.Length - 1
                If outchar(k) <> "0" Then
                    BoolonlyZero = False
                End If
            Next k

            If BoolonlyZero = True Then
                outchar.Remove(outpostion, outchar.Length - outpostion)
            End If

        End If
        ConvertResponse = outchar.ToString

    End Function

#End Region

#Region "Check Response"

    Public Property CellAddress() As Integer
        Get
            Return m_cellAddress
        End Get
        Set(ByVal value As Integer)
            m_cellAddress = value
        End Set

    End Property

    Public Property SetKey() As String
        Get
            Return m_Key
        End Get
        Set(ByVal value As String)
            m_Key = value
        End Set

    End Property
    Public Enum ErrorCode
        S_OK = 1
        DONGLE_NOT_FOUND = 2
        DONGLE_NOT_VERIFIED = 3
        INVALID_LICENSE_KEY = 4
        INVALID_CUSTOM_KEY = 5
    End Enum

    ''' <summary>
    ''' The packet must be formatted and initialized and a unit found before any query or read. Each
    ''' later failure returns its own ErrorCode and skips the remaining checks.
    ''' </summary>
    Public Function validateDongle() As ErrorCode

        Dim iFound As Boolean
        Dim status As Short
        Dim outdata As Short
        Dim result As String
        Dim iLoop1 As Integer

        oSuperPro.RNBOsproFormatPacket(1028)
        oSuperPro.RNBOsproInitialize()
        oSuperPro.RNBOsproSetContactServer("RNBO_STANDALONE")
        status = oSuperPro.RNBOsproFindFirstUnit(&HC830)

        ' Any non-zero status means no unit was found.
        If (status <> 0) Then
            Return ErrorCode.DONGLE_NOT_FOUND

        End If

        result = ""
        result = GetQuery()

        iFound = False

        ' An empty reply skips matching and ends as INVALID_LICENSE_KEY.
        If (result <> "") Then

            For iLoop1 = 0 To arrResponseString.Length - 1
                If result = arrResponseString(iLoop1) Then
                    iFound = True
                    Exit For
                End If
            Next

        End If

        If iFound = False Then
            Return ErrorCode.INVALID_LICENSE_KEY

        Else

            status = oSuperPro.RNBOsproExtendedRead(11, outdata, 1)
            ' A zero in cell 11 is reported as DONGLE_NOT_VERIFIED.
            If (outdata = 0) Then
                Return ErrorCode.DONGLE_NOT_VERIFIED
            End If

            ' The string decoded from cell 12 onward must equal objLicenseInfo.GetCustomValue.
            If ReadCustomValue() <> objLicenseInfo.GetCustomValue Then
                Return ErrorCode.INVALID_CUSTOM_KEY

            End If

        End If

        Return ErrorCode.S_OK

    End Function
#End Region

#Region "Custom Values"

    ''' <summary>
    ''' Cell 12 holds a count n, and cells 13 to 12+n are read one at a time, appended as hex, then
    ''' decoded by C_HexConverter.Data_Hex_Asc. For example, n = 3 reads cells 13, 14 and 15.
    ''' </summary>
    Private Function ReadCustomValue() As String
        Dim customvaluehex As String
        Dim addrstartreadwrite As Integer = 12
        Dim outbytehex0 As Integer
        Dim outbytehex1 As Integer
        Dim i As Integer
        Dim temp As String

        oSuperPro.RNBOsproExtendedRead(addrstartreadwrite, outbytehex0, 1)
        customvaluehex = ""

        ' The For bound is evaluated once, so zeroing outbytehex0 inside the loop does not shorten
        ' it.
        For i = 1 To outbytehex0
            addrstartreadwrite = addrstartreadwrite + 1
            outbytehex0 = 0
            oSuperPro.RNBOsproExtendedRead(addrstartreadwrite, outbytehex1, 1)

            ' Base-16 Convert.ToString gives lowercase digits without padding, so 10 adds 'a' and
            ' 4 adds just '4'.
            temp = Convert.ToString(outbytehex1, 16)
            customvaluehex = customvaluehex + temp

        Next i

        Dim objhexConvert As C_HexConverter
        objhexConvert = New C_HexConverter

        Return objhexConvert.Data_Hex_Asc(customvaluehex)

    End Function

#End Region

#Region "Check Query"

    ''' <summary>
    ''' Parses hex digit pairs into bytes, e.g. '1F' gives 31 and '0a3c' gives {10, 60}. The input
    ''' needs an even length because each step reads two characters. Nothing or an empty string
    ''' returns Nothing, since VB compares them as equal.
    ''' </summary>
    Public Function ConvertQueryData(ByVal input As String) As Byte()
        If input = Nothing Then Return Nothing

        Dim indexPos As Short = 0 'charpos is the position in the input string starting at 0
        Dim bytePos As Short = 0 'bytepos is the position in the byte array out starting from 0
        Dim upInput As String = input.ToUpper 'make it upper case
        Dim chrLength As Integer = upInput.Length() 'how many characters

        Dim out(chrLength / 2 - 1) As Byte 'the byte array we will be returning

        Dim chr As Char 'temp holding variable. This is the first character were looking at
        Dim nextchr As Char 'temp holding variable2. The second char were looking at.

        Dim byte1, byte2 As Short 'these will be the two 4 bit values.

        Do While indexPos < upInput.Length() ' cycle through the input string
            chr = upInput.Chars(indexPos)
            nextchr = upInput.Chars(indexPos + 1)

            If chr >= "0" And chr <= "9" Then
                byte1 = (Asc(chr) - Asc("0")) * 16
            Else
                ' For letters, subtracting 7 beyond '0' maps 'A' (65) to 65 - 48 - 7 = 10.
                byte1 = (Asc(chr) - Asc("0") - 7) * 16
            End If

            If nextchr >= "0" And nextchr <= "9" Then
                byte2 = Asc(nextchr) - Asc("0")
            Else
                byte2 = (Asc(nextchr) - Asc("0") - 7)

            End If

            out(bytePos) = byte1 + byte2

            bytePos = bytePos + 1
            indexPos = indexPos + 2

        Loop

        Return out
    End Function

    ''' <summary>
    ''' Returns 0 with OutData set, or -1 when the text is not hex or does not fit Int32; in that
    ''' case OutData keeps its prior value because the assignment never runs.
    ''' </summary>
    Public Shared Function ConvHexData(ByRef thisString As String, ByRef OutData As Integer) As Short

        Try
            OutData = Convert.ToInt32(thisString, 16)

        Catch ex As OverflowException
            Return -1

        Catch ex As FormatException
            Return -1
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Returns 1 for Nothing or empty, 2 when longer than length, 3 when not parsable hex, and
    ''' otherwise 0 with OutData set. For example, 'FFFFF' with length 4 gives 2.
    ''' </summary>
    Public Shared Function isValidData(ByRef thisString As String, ByVal length As Integer, ByRef OutData As Integer) As Short

        If thisString = Nothing Then Return 1

        If thisString.Length <= 0 Then Return 1

        If thisString.Length > length Then Return 2

        If ConvHexData(thisString, OutData) = -1 Then Return 3

        Return 0

    End Function

    ''' <summary>
    ''' Sends SetKey, converted to bytes, as a query to cell CellAddress and returns the reply as
    ''' hex, or an empty string on non-zero status. The reply buffer matches the query size, so an
    ''' 8-digit key gives 4 bytes each way.
    ''' </summary>
    Public Function GetQuery() As String

        Dim celladd As Integer = 0
        Dim retval As Short = -1
        Dim status As Short
        Dim querydata As Byte()
        Dim keyval As String = ""
        Dim result As Byte()
        Dim resultdata As Long = 0

        ' CellAddress passes through a string and back to Integer, so celladd ends up equal to it.
        keyval = CellAddress
        celladd = keyval

        If (retval = 1) Then

            Return ""

        ElseIf (retval = 2) Then

            Return ""

        ElseIf (retval = 3) Then
            Return ""

        Else

            keyval = SetKey
            ReDim result(keyval.Length / 2 - 1)
            ReDim querydata(keyval.Length / 2 - 1)

            querydata = ConvertQueryData(keyval)

            status = oSuperPro.RNBOsproQuery(celladd, querydata, result, resultdata, keyval.Length / 2)

            If (status = 0) Then
                Return ConvertResponse(result)
            Else
                Return ""
            End If

        End If

    End Function

#End Region

End Class
