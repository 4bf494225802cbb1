''' <summary>
''' Drives the socket server end to end over loopback TCP. Each test starts a validator on a fresh
''' port with the shared LDF, sends 268-byte request packets and reads back the Int32 reply. It then
''' checks the log, the module-level licence state and the connect and disconnect events. Because
''' the key check refuses every request, the second test calls the version, instance and binding
''' checks directly after each request.
''' </summary>
Public Class TcpServerTests
    Inherits LicenseTestBase

    Private Function StartServer(ByVal validator As C_Validator) As Integer
        Dim port As Integer = FreePort()
        validator.IPAddress = "127.0.0.1"
        validator.PortNo = port
        ' The server is hosted only with a non-empty address and a nonzero port, both of which are
        ' set just above.
        Assert.Equal(C_Validator.Error_Code.S_OK, validator.init(WriteLdf(LICENCE_XML), C_Validator.CommunicationType.SOCKET))
        Return port
    End Function

    <Fact>
    Public Sub RequestsAreAnsweredOverTcpAndRefusedByTheKeyCheck()
        Dim validator As New C_Validator
        Dim port As Integer = StartServer(validator)
        Using client As New TcpClient("127.0.0.1", port)
            ' Product 10 is listed, but its time-bound key is refused, so the reply is 0 and the
            ' log names the key.
            Assert.Equal(0, Ask(client, Request(10, 1, "1.0", "machine-1")))
            Assert.Contains("Invalid Time bound key", ReadLog())
            ' Product 99 is not in the LDF, so it is refused as not listed.
            Assert.Equal(0, Ask(client, Request(99, 1, "1.0", "machine-1")))
            Assert.Contains("Product not listed", ReadLog())
            ' The NUL padding of the fixed-width fields must not reach the log.
            Assert.DoesNotContain(vbNullChar, ReadLog())
        End Using

        validator.CloseLicenseController()
        ' After close nothing listens on the port, so connecting throws.
        Assert.Throws(Of SocketException)(Sub() Call New TcpClient("127.0.0.1", port).Close())

        ' Started again in the same process, it serves again.
        port = StartServer(validator)
        Using client As New TcpClient("127.0.0.1", port)
            Assert.Equal(0, Ask(client, Request(99, 1, "1.0", "machine-1")))
        End Using
    End Sub

    <Fact>
    Public Sub BehindTheKeyCheckVersionInstancesAndDisconnect()
        Dim validator As New C_Validator
        Dim connected As New List(Of String)
        Dim disconnected As New List(Of String)
        AddHandler validator.ApplicationConnected, Sub(p, a, u, playerID, n) connected.Add(playerID & "/" & u)
        AddHandler validator.ApplicationDisConnected, Sub(p, a, u) disconnected.Add(p & "/" & a & "/" & u)
        Dim port As Integer = StartServer(validator)
        ' objLicenseInfo is module state that init fills in, so these are the same objects the
        ' server counts instances on.
        Dim product As C_Products = objLicenseInfo.GetProductByID(10)
        Dim viewer As C_SubProducts = product.GetSubProductByID(1)
        Dim editor As C_SubProducts = product.GetSubProductByID(2)

        Using first As New TcpClient("127.0.0.1", port), second As New TcpClient("127.0.0.1", port)
            Ask(first, Request(10, 1, "9.9", "machine-1"))
            Assert.True(CheckSubProductID())
            ' Version "9.9" differs from Viewer's "1.0", so the application check passes and the
            ' version check fails.
            Assert.False(CheckVersionNo())

            Ask(first, Request(10, 1, "1.0", "machine-1"))
            Dim log As String = ReadLog()
            ' The client ID is the number after the 25-character "Processing Request from: " in
            ' the latest log entry.
            Dim firstID As Long = CLng(log.Substring(log.LastIndexOf("Processing Request from: ") + 25).Split(" "c)(0))
            ' Bound as CheckNAssignUniqueID binds it, from the NUL-padded request.
            product.UniqueIndetifier = New String(objRequestData.UniqueIdentifier)
            ' Viewer allows one instance. This first request passes all three checks, raises
            ' ApplicationConnected once and counts one running instance.
            Assert.True(CheckSubProductID() AndAlso CheckVersionNo() AndAlso CheckNoOfInstances())
            Assert.Equal(New String() {firstID & "/machine-1"}, connected.ToArray())
            Assert.Equal(1, viewer.GetRunningInstances)

            ' Two more requests over the same connection, each allowed an Editor instance.
            For attempt As Integer = 1 To 2
                Ask(first, Request(10, 2, "2.0", "machine-1"))
                Assert.True(CheckSubProductID() AndAlso CheckVersionNo() AndAlso CheckNoOfInstances())
            Next
            ' Editor allows 3 instances, so both requests pass and leave 2 running.
            Assert.Equal(2, editor.GetRunningInstances)

            Ask(second, Request(10, 1, "1.0", "machine-1"))
            Assert.True(CheckSubProductID() AndAlso CheckVersionNo())
            ' Viewer's only instance is held through the first connection, so the second client is
            ' refused.
            Assert.False(CheckNoOfInstances())

            first.Close()
            ' Closing the first client releases each instance it held, with one
            ' ApplicationDisConnected per instance; the wait lasts up to 10 s.
            WaitFor(Function() disconnected.Count = 3)
            ' The two Editor releases are reported before the Viewer release.
            Assert.Equal(New String() {"10/2/machine-1", "10/2/machine-1", "10/1/machine-1"}, disconnected.ToArray())
            Assert.Equal(0, viewer.GetRunningInstances)
            Assert.Equal(0, editor.GetRunningInstances)
            ' Once every instance is released, the product's bound unique ID is empty again.
            Assert.Equal("", product.UniqueIndetifier)
            ' No log line may report client 0.
            Assert.DoesNotContain(" Player : 0", ReadLog())
        End Using
    End Sub
End Class
