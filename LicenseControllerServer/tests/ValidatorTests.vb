''' <summary>
''' Checks init and both LDF loaders without a socket client. The cases are a standalone load,
''' malformed XML, a socket init with no address, the per-product application lists, and a listed
''' product that its key still refuses.
''' </summary>
Public Class ValidatorTests
    Inherits LicenseTestBase

    <Fact>
    Public Sub StandaloneInitLoadsTheLicenceAndAuthorizeMeStaysBehindTheKey()
        Dim validator As New C_Validator
        Dim ldf As String = WriteLdf(LICENCE_XML)
        Assert.Equal(C_Validator.Error_Code.S_OK, validator.init(ldf, C_Validator.CommunicationType.STANDALONE))
        ' Opening with FileShare.None succeeds only if init has closed its reader on the LDF.
        File.Open(ldf, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        Assert.Equal("CUST1", objLicenseInfo.GetCustomValue)
        Assert.NotNull(objLicenseInfo.GetProductByID(10).GetSubProductByID(2))
        ' App 3 belongs to product 20, so product 10 must not find it.
        Assert.Null(objLicenseInfo.GetProductByID(10).GetSubProductByID(3))
        ' NoOfInstance holds the attribute text "2".
        Assert.Equal("2", objLicenseInfo.GetProductByID(20).GetSubProductByID(3).NoOfInstance)

        Assert.Equal(0, validator.AuthorizeMe(10, 1, 1, "1.0", "machine-1"))
        Assert.Contains("Invalid Time bound key", ReadLog())
    End Sub

    <Fact>
    Public Sub MalformedLdfGivesReadingXmlError()
        ' The unclosed elements make LoadXml throw, and LoadXML maps that to READING_XML_ERROR.
        Assert.Equal(C_Validator.Error_Code.READING_XML_ERROR, New C_Validator().init(WriteLdf("<LDF><PRODUCT ID=""10"">"), C_Validator.CommunicationType.STANDALONE))
    End Sub

    <Fact>
    Public Sub SocketWithoutAddressReturnsZero()
        Dim validator As New C_Validator With {.PortNo = FreePort()}
        ' No IPAddress is set, so init skips hosting and returns 0.
        Assert.Equal(0, validator.init(WriteLdf(LICENCE_XML), C_Validator.CommunicationType.SOCKET))
    End Sub

    <Fact>
    Public Sub LoaderGivesEachProductOnlyItsOwnApplications()
        Directory.CreateDirectory("C:")
        File.WriteAllText(Path.Combine("C:", "Product.xml"), LICENCE_XML)
        ' C_loader reads its fixed path as plain XML, with no deserializing, and replaces
        ' objLicenseInfo.
        Call New C_loader().LoadXML()
        Assert.Equal(2, objLicenseInfo.GetProductByID(10).GetNoOfSubProducts)
        Assert.Equal(1, objLicenseInfo.GetProductByID(20).GetNoOfSubProducts)
        Assert.NotNull(objLicenseInfo.GetProductByID(20).GetSubProductByID(3))
    End Sub

    <Fact>
    Public Sub CheckValidityRefusesAListedProductWhoseKeyIsRefused()
        ' LoadXML writes to the log, so a throwaway writer stands in when init has not run.
        objWriter = New StreamWriter(New MemoryStream())
        Assert.Equal(C_Validator.Error_Code.S_OK, New C_Validator().LoadXML(LICENCE_XML))
        Assert.Equal(0, objLicenseInfo.GetProductByID(10).CheckProductTimeBoundKey())
        ' CheckValidity refuses product 10 although it is listed, matching the 0 from its key
        ' check above.
        Assert.Equal(0, objLicenseInfo.CheckValidity(10, 1, 1))
    End Sub
End Class
