Public Class TcpServerTests
    Inherits LicenseTestBase

    Private Function StartServer(ByVal validator As C_Validator) As Integer
        Dim port As Integer = FreePort()
        validator.IPAddress = "127.0.0.1"
        validator.PortNo = port
        Assert.Equal(1, validator.init(WriteLdf(LICENCE_XML), C_Validator.CommunicationType.SOCKET))
        Return port
    End Function

    <Fact>
    Public Sub RequestsAreAnsweredOverTcpAndRefusedByTheKeyCheck()
        Dim validator As New C_Validator
        Dim port As Integer = StartServer(validator)
        Using client As New TcpClient("127.0.0.1", port)
            Assert.Equal(0, Ask(client, Request(10, 1, "1.0", "machine-1")))
            Assert.Contains("Invalid Time bound key", ReadLog())
            Assert.Equal(0, Ask(client, Request(99, 1, "1.0", "machine-1")))
            Assert.Contains("Product not listed", ReadLog())
        End Using

        validator.CloseLicenseController()
        Assert.Throws(Of SocketException)(Sub() Call New TcpClient("127.0.0.1", port).Close())
    End Sub

    <Fact>
    Public Sub BehindTheKeyCheckVersionInstancesAndDisconnect()
        Dim validator As New C_Validator
        Dim connected As New List(Of Long)
        Dim disconnected As New List(Of String)
        AddHandler validator.ApplicationConnected, Sub(p, a, u, playerID, n) connected.Add(playerID)
        AddHandler validator.ApplicationDisConnected, Sub(p, a, u) disconnected.Add(p & "/" & a & "/" & u)
        Dim port As Integer = StartServer(validator)
        Dim product As C_Products = objLicenseInfo.GetProductByID(10)
        Dim viewer As C_SubProducts = product.GetSubProductByID(1)

        Using first As New TcpClient("127.0.0.1", port), second As New TcpClient("127.0.0.1", port)
            Ask(first, Request(10, 1, "9.9", "machine-1"))
            Assert.True(CheckSubProductID())
            Assert.False(CheckVersionNo())

            Ask(first, Request(10, 1, "1.0", "machine-1"))
            Dim log As String = ReadLog()
            Dim firstID As Long = CLng(log.Substring(log.LastIndexOf("Processing Request from: ") + 25).Split(" "c)(0))
            product.UniqueIndetifier = "machine-1"
            Assert.True(CheckSubProductID() AndAlso CheckVersionNo() AndAlso CheckNoOfInstances())
            Assert.Equal(New Long() {firstID}, connected.ToArray())
            Assert.Equal(1, viewer.GetRunningInstances)

            Ask(second, Request(10, 1, "1.0", "machine-1"))
            Assert.True(CheckSubProductID() AndAlso CheckVersionNo())
            Assert.False(CheckNoOfInstances())

            first.Close()
            WaitFor(Function() disconnected.Count = 1)
            Assert.Equal("10/1/machine-1", disconnected(0))
            Assert.Equal(0, viewer.GetRunningInstances)
            Assert.Equal("", product.UniqueIndetifier)
        End Using
    End Sub
End Class
