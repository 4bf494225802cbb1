<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds LDFs and request packets, and closes what init leaves open. The modules' state is
''' global, so the tests run one at a time.
''' </summary>
Public MustInherit Class LicenseTestBase
    Implements IDisposable

    ''' <summary>
    ''' Product 10 has Viewer (ID 1, 1 instance) and Editor (ID 2, 3 instances); product 20 has
    ''' Reader (ID 3, 2 instances). App IDs are unique across products, so a lookup under the wrong
    ''' product gives Nothing.
    ''' </summary>
    Protected Const LICENCE_XML As String =
        "<LDF MECHANISM=""1"" MASTERKEYID=""MK1"" CUSTOMID=""CUST1"">" &
        "<PRODUCT ID=""10"" NAME=""Alpha"" LICENSEKEY=""KEY-A""><APP ID=""1"" NAME=""Viewer"" VERSIONNO=""1.0"" INSTANCES=""1""/><APP ID=""2"" NAME=""Editor"" VERSIONNO=""2.0"" INSTANCES=""3""/></PRODUCT>" &
        "<PRODUCT ID=""20"" NAME=""Beta"" LICENSEKEY=""KEY-B""><APP ID=""3"" NAME=""Reader"" VERSIONNO=""1.0"" INSTANCES=""2""/></PRODUCT>" &
        "</LDF>"

    Protected Shared Function WriteLdf(ByVal xml As String) As String
        Dim path As String = IO.Path.GetTempFileName()
        ' Serialized the same way init deserializes it, so init gets this XML back.
        File.WriteAllText(path, New C_SerializeObject(Of String)().Serialize(xml))
        Return path
    End Function

    Protected Shared Function ReadLog() As String
        ' FileShare.ReadWrite lets the log be read while init's StreamWriter still holds it open.
        Using stream As New FileStream(Path.Combine(Directory.GetCurrentDirectory(), "HostLicense.txt"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Return New StreamReader(stream).ReadToEnd()
        End Using
    End Function

    Protected Shared Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        ' Binding port 0 lets the OS pick a free port, which is then released for the server to
        ' bind.
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    ' The 268-byte RECEIVE_DATA packet as marshalled.
    Protected Shared Function Request(ByVal productID As Integer, ByVal appID As Integer, ByVal version As String, ByVal uniqueID As String) As Byte()
        ' Layout: product ID Int32 at 0, app ID Int32 at 4, version ASCII from 8 to 135, unique ID
        ' from 136 to 263, and packet type Int32 at 264. Unwritten bytes stay 0 as NUL padding,
        ' and 4+4+128+128+4 = 268.
        Dim packet(267) As Byte
        BitConverter.GetBytes(productID).CopyTo(packet, 0)
        BitConverter.GetBytes(appID).CopyTo(packet, 4)
        Encoding.ASCII.GetBytes(version).CopyTo(packet, 8)
        Encoding.ASCII.GetBytes(uniqueID).CopyTo(packet, 136)
        BitConverter.GetBytes(1).CopyTo(packet, 264)
        Return packet
    End Function

    ' Sends one request and waits for the one Int32 reply.
    Protected Shared Function Ask(ByVal client As TcpClient, ByVal packet As Byte()) As Integer
        Dim reply(3) As Byte
        Dim stream As NetworkStream = client.GetStream()
        ' A 10 s timeout turns a missing reply into an IOException instead of a hang.
        stream.ReadTimeout = 10000
        stream.Write(packet, 0, packet.Length)
        Dim got As Integer = 0
        ' Read can return fewer bytes than requested, so it loops until all 4 have arrived.
        Do While got < 4
            Dim n As Integer = stream.Read(reply, got, 4 - got)
            If n = 0 Then Throw New IOException("connection closed")
            got += n
        Loop
        Return BitConverter.ToInt32(reply, 0)
    End Function

    Protected Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Date.Now.AddSeconds(10)
        ' Polls every 50 ms for up to 10 s, because disconnects are handled on the server's timer
        ' threads.
        Do Until condition() OrElse Date.Now > deadline
            Thread.Sleep(50)
        Loop
        Assert.True(condition())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' objValidator and objWriter are module-level, so each test closes the last initialised
        ' validator and the log writer, and the next init overwrites a closed log.
        If objValidator IsNot Nothing Then objValidator.CloseLicenseController()
        If objWriter IsNot Nothing Then objWriter.Close()
        objWriter = Nothing
    End Sub
End Class
