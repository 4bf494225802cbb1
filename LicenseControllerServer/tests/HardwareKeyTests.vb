''' <summary>
''' Checks the dongle and hex helpers with no hardware key attached. TimerTick must raise
''' HardwareRemoved, and each conversion helper is pinned down by worked values.
''' </summary>
Public Class HardwareKeyTests

    <Fact>
    Public Sub TimerTickRaisesHardwareRemovedWithNoKeyAttached()
        Dim removed As Boolean = False
        Dim validator As New C_Validator
        AddHandler validator.HardwareRemoved, Sub() removed = True
        ' Called directly, so the test does not wait for the three-minute timer.
        validator.TimerTick()
        Assert.True(removed)
        Assert.Equal(C_ValidateDongle.ErrorCode.DONGLE_NOT_FOUND, New C_ValidateDongle().validateDongle())
    End Sub

    <Fact>
    Public Sub ConvertResponseSwapsNibblesAndTrimsAZeroTail()
        Dim dongle As New C_ValidateDongle
        Assert.Equal("BA", dongle.IntToHex(&HAB, 2))
        Assert.Equal("AB01", dongle.ConvertResponse(New Byte() {&HAB, &H1}))
        Dim response(19) As Byte
        response(0) = &H12 : response(3) = &H78
        ' Trailing zero bytes are dropped: a 20-byte response with only bytes 0 and 3 set keeps 4
        ' bytes, which gives 8 digits.
        Assert.Equal("12000078", dongle.ConvertResponse(response))
        response(19) = 1
        ' Once the last byte is nonzero nothing is trimmed, so 20 bytes give 40 digits.
        Assert.Equal(40, dongle.ConvertResponse(response).Length)
    End Sub

    <Fact>
    Public Sub ConvertQueryDataTurnsHexIntoBytes()
        Assert.Equal(New Byte() {&HA, &HFF, &H10}, New C_ValidateDongle().ConvertQueryData("0aFF10"))
    End Sub

    <Fact>
    Public Sub IsValidDataCodes()
        Dim value As Integer
        ' The codes are 1 for empty input, 2 for input longer than the limit (5 > 4), 3 for
        ' non-hex text, and 0 for valid input, which also sets value ("1F" = 31).
        Assert.Equal(1S, C_ValidateDongle.isValidData("", 4, value))
        Assert.Equal(2S, C_ValidateDongle.isValidData("12345", 4, value))
        Assert.Equal(3S, C_ValidateDongle.isValidData("ZZ", 4, value))
        Assert.Equal(0S, C_ValidateDongle.isValidData("1F", 4, value))
        Assert.Equal(31, value)
    End Sub

    <Fact>
    Public Sub HexConverterRoundTrips()
        Dim converter As New C_HexConverter
        Assert.Equal("415A", converter.Data_Asc_Hex("AZ"))
        Assert.Equal("AZ", converter.Data_Hex_Asc("415A"))
        ' A control character survives the round trip because each code is padded to two digits.
        Assert.Equal(vbTab & "A", converter.Data_Hex_Asc(converter.Data_Asc_Hex(vbTab & "A")))
    End Sub
End Class
