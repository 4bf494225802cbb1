Imports System.Runtime.InteropServices

''' <summary>
''' Hosts a TCP licence server through the native NetworkLayer.dll and decides, for each request,
''' whether a client application may run. ProcessRequest polls for one packet, unmarshals it into
''' RECEIVE_DATA, stores it in objRequestData and ReceivedPlayerID, then runs ValidateLicense and
''' sends the 0 or 1 verdict back to that client. The checks run in a fixed order because each
''' stores state the next one reads: CheckNAssignUniqueID picks objCurrentProduct, CheckSubProductID
''' picks objCurrentSubProduct, and CheckNoOfInstances records the client in clMainPlayer.
''' ProcessDisconnect polls for dropped clients, and DisconnectClientByID undoes that registration.
''' All logging goes through WriteLog, so objWriter must be open before any of this runs.
''' </summary>
Module modDplayHosting
    Public objData As RECEIVE_DATA
    Public Declare Function HostTCPServer Lib "NetworkLayer.dll" (ByVal port As UShort, Optional ByVal bLog As Boolean = False) As Integer

    Public Declare Function HostTCPServerByIP Lib "NetworkLayer.dll" (ByVal ipAddr As String, ByVal port As UShort, Optional ByVal bLog As Boolean = False) As Integer

    Public Declare Sub ShutDownTCPServer Lib "NetworkLayer.dll" ()

    Public Declare Function GetNumClientConnections Lib "NetworkLayer.dll" () As Integer

    Public Declare Sub SendDataToTCPClientByID Lib "NetworkLayer.dll" (ByVal clientID As UInteger, ByVal byteArray() As Byte, ByVal len As Integer)

    Public Declare Sub SendDataToAllTCPClients Lib "NetworkLayer.dll" (ByVal byteArray() As Byte, ByVal len As Integer)

    Public Declare Function IsTCPClientExists Lib "NetworkLayer.dll" (ByVal clientID As UInteger) As Boolean

    Public Declare Sub SetClientConnectCallBack Lib "NetworkLayer.dll" (ByVal obj As ClientConnDetails)

    Public Declare Sub SetClientDisconnectCallBack Lib "NetworkLayer.dll" (ByVal obj As ClientConnDetails)

    Public Declare Sub SetTCPServerRecvDataCallBack Lib "NetworkLayer.dll" (ByVal obj As ReceiveTCPServerData)

    Public Declare Function GetTCPServerQueueSizeLimit Lib "NetworkLayer.dll" () As Integer

    Public Declare Sub SetTCPServerQueueSizeLimit Lib "NetworkLayer.dll" (ByVal limit As Integer)

    ''' <summary>
    ''' Returns True when a packet was dequeued; clientID and len come back ByRef, and the bytes are
    ''' written into the caller's array.
    ''' </summary>
    Public Declare Function PollTCPServer Lib "NetworkLayer.dll" (ByRef clientID As UInt32, ByVal byteArray() As Byte, ByRef len As Integer) As Boolean

    ''' <summary>
    ''' Only the first array element is passed ByRef, so the native side writes the IDs into the
    ''' caller's contiguous array from that address.
    ''' </summary>
    Public Declare Function PollTCPServerCurrDisConnClients Lib "NetworkLayer.dll" (ByRef clientID As UInt32, ByRef clientCount As Integer) As Boolean

    Structure SEND_STATUS
        Dim iRetval As Integer
    End Structure
    ''' <summary>
    ''' Wire layout of a client request; BulidStr reads it straight from the received bytes, so the
    ''' field order and the 128-element arrays must stay exactly as declared.
    ''' </summary>
    Public Structure RECEIVE_DATA
        Public ProductID As Integer
        Public APP_ID As Integer
        ''' <summary>
        ''' Text arrives null-terminated inside the fixed-size array; GetStringFromCharArray cuts it
        ''' at the first null before any comparison.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=128, ArraySubType:=UnmanagedType.AsAny)> Public VersionNo() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=128, ArraySubType:=UnmanagedType.AsAny)> Public UniqueIdentifier() As Char
        Public PacketType As Integer

    End Structure
    Private Structure Rec_Data
        Dim playerID As UInt32
        Dim objR As RECEIVE_DATA
    End Structure

    Public Event ApplicationConnected(ByVal ProuductID As Integer, ByVal SubProductID As Integer, ByVal UniqueID As String, ByVal PlayerID As Long, ByVal NoOfInstance As Integer)
    Public Event ApplicationDisConnected(ByVal ProuductID As Integer, ByVal SubProductID As Integer, ByVal UniqueID As String)
    ''' <summary>
    ''' One C_Player per accepted client, indexed from 1 as Collection is; DisconnectClientByID
    ''' searches it by client ID to release that client's slot.
    ''' </summary>
    Public clMainPlayer As New Collection

    Public objSendStatus As SEND_STATUS
    ''' <summary>
    ''' Request currently being validated; ProcessRequest sets it, together with ReceivedPlayerID,
    ''' before ValidateLicense and the Check functions read it.
    ''' </summary>
    Public objRequestData As RECEIVE_DATA = Nothing

    Private objCurrentProduct As C_Products
    Private objCurrentSubProduct As C_SubProducts
    Private ReceivedPlayerID As UInt32 = 0

    Private iRequestCount As Integer = 0
    Private iProcessedCounter As Integer = 1

    Private iDisConnectCount As Integer = 0
    Delegate Sub SckRecvData(ByVal playerID As UInt32, ByVal iAddress As IntPtr, ByVal size As Integer)
    Delegate Sub ApplicationCon(ByVal ProuductID As Integer, ByVal SubProductID As Integer, ByVal UniqueID As String, ByVal PlayerID As Long, ByVal NoOfInstance As Integer)
    Delegate Sub PlayerConnDetails(ByVal playerID As UInt32)
    Delegate Sub ClientConnDetails(ByVal clientID As UInt32)
    Delegate Sub ReceiveTCPServerData(ByVal clientID As UInt32, ByVal iAddress As IntPtr, ByVal size As Integer)
    Public PID As Integer
    Public objWriter As System.IO.StreamWriter

    Public Sub ProcessRequest()
        Dim len As Integer
        Dim byteArrayFromClient(1024) As Byte
        len = 1024
        Dim objReceivedData As New RECEIVE_DATA
        Dim clientID As UInt32 = 0
        Dim retVal As Boolean

        ' Handles at most one queued packet per call, so the caller must keep invoking this to
        ' drain the queue.
        retVal = PollTCPServer(clientID, byteArrayFromClient, len)
        If retVal = True Then
            SyncLock byteArrayFromClient
                iRequestCount += 1
                objReceivedData = BulidStr(byteArrayFromClient, objReceivedData.GetType)

                objRequestData = Nothing
                WriteLog(" Count : " & iRequestCount & "   Processing Request from: " & clientID & " Product ID : " & objReceivedData.ProductID & " Sub Product ID : " & objReceivedData.APP_ID & " Version No : " & GetStringFromCharArray(objReceivedData.VersionNo))
                ' The client may have dropped between the poll and the reply; only a
                ' still-connected client is validated, so no instance slot is taken for a client
                ' that is already gone.
                retVal = IsTCPClientExists(clientID)
                If retVal = True Then

                    ReceivedPlayerID = clientID
                    objRequestData = objReceivedData

                    ' The reply is the Integer from ValidateLicense, marshalled by SendData into 4
                    ' bytes holding 1 for allowed or 0 for refused.
                    SendData(ReceivedPlayerID, ValidateLicense())

                End If

            End SyncLock

        End If
    End Sub

    Public Sub ProcessDisconnect()
        Dim clientIDs() As UInteger
        Dim clientCount As Integer
        ReDim clientIDs(0 To 200)
        ' The loop is capped by the array size, so a reported count above 201 touches only the 201
        ' slots that exist.
        If PollTCPServerCurrDisConnClients(clientIDs(0), clientCount) = True Then
            SyncLock clientIDs
                For i As Integer = 0 To Math.Min(clientCount, clientIDs.Length) - 1

                    DisconnectClientByID(clientIDs(i))
                Next
            End SyncLock


        End If
    End Sub

    Private Function DisconnectClientByID(ByVal ID As UInt32) As Integer
        iDisConnectCount += 1
        WriteLog("Disconnect Received from :" & ID & " Player : " & iDisConnectCount)
        Dim objPlayer As C_Player = Nothing
        Dim playerID As UInt32
        Dim uniqueString As String = ""

        Dim flag As Boolean = False
        playerID = ID

        ' Walks backwards because Remove(i) shifts later items down; a forward walk would skip the
        ' entry after each removal.
        For i As Integer = clMainPlayer.Count To 1 Step -1
            objPlayer = CType(clMainPlayer.Item(i), C_Player)

            With objPlayer
                If .ID = playerID Then
                    flag = True
                    uniqueString = GetStringFromCharArray(.objProduct.UniqueIndetifier)
                    ' Releases the instance count and the player entry first, so RemoveUniqueID
                    ' below sees whether any other client still holds this product.
                    .objSubProduct.Release()
                    .objSubProduct.ReleasePlayer(playerID)
                    RemoveUniqueID(.objProduct)
                    clMainPlayer.Remove(i)
                    objValidator.AppDis(.objProduct.ProductID, .objSubProduct.SubProductID, uniqueString)
                End If
            End With
            objPlayer = Nothing
        Next

        If flag = False Then WriteLog("Disconnect Received from :" & ID & " Player, But not found in list")

    End Function

    ''' <summary>
    ''' arr must hold at least str.Length + 1 elements, since a null terminator is written after the
    ''' last character; with an empty str only arr(0) is set to null.
    ''' </summary>
    Public Sub ConvertStringToCharArray(ByVal str As String, ByVal arr() As Char)

        Dim i As Integer
        For i = 0 To str.Length - 1
            arr(i) = str.Chars(i)
        Next
        arr(i) = ControlChars.NullChar

    End Sub
    Public Function GetStringFromCharArray(ByVal arrChar() As Char) As String

        ' InStr is 1-based, so for the characters "1.0" followed by a null it returns 4 and
        ' Substring(0, 3) yields "1.0"; with no null the whole array is returned.
        Dim iNullPos As Integer = InStr(CType(arrChar, String), vbNullChar)
        If iNullPos > 0 Then
            Return CType(arrChar, String).Substring(0, iNullPos - 1)
        Else
            Return CType(arrChar, String)
        End If
    End Function

    Public Function BulidStr(ByVal Buff() As Byte, ByVal MyType As Type) As Object
        ' The buffer is pinned so the garbage collector cannot move it while PtrToStructure reads
        ' from its address; Buff must be at least as large as MyType's marshalled size.
        Dim handle As GCHandle = GCHandle.Alloc(Buff, GCHandleType.Pinned)
        Dim result As Object = Marshal.PtrToStructure(handle.AddrOfPinnedObject(), MyType)
        handle.Free()
        Return result
    End Function
    Public Sub OnPlayerConnectComplete(ByVal playerID As UInt32)

    End Sub
    Public Sub SendData(ByVal playerId As UInt32, ByVal objData As Object)
        ' Marshals the object into unmanaged memory, copies it into a managed byte array and frees
        ' the unmanaged block before sending, so nothing leaks after the call.
        Dim ptr As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(objData))
        Dim byteArray(0 To Marshal.SizeOf(objData) - 1) As Byte
        Marshal.StructureToPtr(objData, ptr, False)
        Marshal.Copy(ptr, byteArray, 0, Marshal.SizeOf(objData))
        Marshal.FreeCoTaskMem(ptr)
        Dim iSize As Integer = Marshal.SizeOf(objData)
        SendDataToTCPClientByID(playerId, byteArray, iSize)
        byteArray = Nothing
    End Sub

    ''' <summary>
    ''' Checks stop at the first failure; each check after CheckNAssignUniqueID relies on
    ''' objCurrentProduct or objCurrentSubProduct set by an earlier one, so they cannot be
    ''' reordered.
    ''' </summary>
    Public Function ValidateLicense() As Integer
        If CheckProductID() = False Then
            WriteLog("Product not listed")
            Return 0
        End If
        If CheckNAssignUniqueID() = False Then
            WriteLog("Invalid Time bound key or unique indetifier is differen")
            Return 0
        End If
        If CheckSubProductID() = False Then
            WriteLog("Application not listed")
            Return 0
        End If
        If CheckVersionNo() = False Then
            WriteLog("Version No mismatched")
            Return 0
        End If
        If CheckNoOfInstances() = False Then
            WriteLog("Reached to the maximum level, new instance can not run")
            Return 0
        End If
        WriteLog("Application is allowed to run")
        Return 1
    End Function

    ''' <summary>
    ''' Returns 1 unconditionally.
    ''' </summary>
    Public Function CheckHardware() As Integer
        Dim funRet As Integer = 1
        Return funRet
    End Function


    Public Function CheckProductID() As Boolean
        Dim retVal As Boolean = False
        If IsNothing(objLicenseInfo.GetProductByID(objRequestData.ProductID)) Then
        Else
            retVal = True
        End If
        Return retVal
    End Function

    Public Function CheckNAssignUniqueID() As Boolean
        Dim strTimeBoundKey As String
        Dim clProduct As Collection = objLicenseInfo.GetProductsCollectionByID(objRequestData.ProductID)
        objCurrentProduct = New C_Products
        objCurrentProduct = Nothing
        objCurrentSubProduct = New C_SubProducts
        objCurrentSubProduct = Nothing

        ' First looks for a licence entry already bound to this client's identifier, comparing
        ' only the text before each null terminator.
        For i As Integer = 1 To clProduct.Count
            If Not IsNothing(CType(clProduct.Item(i), C_Products).UniqueIndetifier) Then
                If GetStringFromCharArray(CType(clProduct.Item(i), C_Products).UniqueIndetifier) = GetStringFromCharArray(objRequestData.UniqueIdentifier) Then
                    objCurrentProduct = CType(clProduct.Item(i), C_Products)
                    Exit For
                End If
            End If
        Next

        ' If no entry is bound yet, the first entry with an empty identifier is claimed by storing
        ' the request's identifier in it.
        If IsNothing(objCurrentProduct) Then
            For i As Integer = 1 To clProduct.Count
                If CType(clProduct.Item(i), C_Products).UniqueIndetifier = "" Then
                    objCurrentProduct = CType(clProduct.Item(i), C_Products)
                    objCurrentProduct.UniqueIndetifier = New String(objRequestData.UniqueIdentifier)
                    Exit For
                End If
            Next
        End If

        If IsNothing(objCurrentProduct) = True Then
            Return False
        End If

        ' A zero time-bound key result unbinds the entry again, provided no client is still
        ' registered under it.
        With objCurrentProduct
            If .CheckProductTimeBoundKey = 0 Then
                RemoveUniqueID(objCurrentProduct)
                Return False
            End If
        End With

        Return True
    End Function

    Public Function CheckSubProductID() As Boolean
        ' A sub product missing here releases the product claimed above, so a refused request does
        ' not keep a licence entry bound.
        objCurrentSubProduct = objCurrentProduct.GetSubProductByID(objRequestData.APP_ID)
        If IsNothing(objCurrentSubProduct) Then
            RemoveUniqueID(objCurrentProduct)
            Return False
        End If
        Return True
    End Function
    Private Sub RemoveUniqueID(ByVal obj As C_Products, Optional ByVal forceClear As Boolean = False)

        Dim flag As Boolean = False

        ' Without forceClear the identifier is cleared only when no sub product has any registered
        ' player, so an entry stays bound while any instance of it runs; forceClear instead resets
        ' every sub product and leaves the identifier as it is.
        If forceClear = False Then
            For i As Integer = 1 To obj.GetNoOfSubProducts
                If obj.GetSubProductInfoBySeqNo(i).clPlayer.Count > 0 Then
                    flag = True
                    Exit For
                End If
            Next
            If flag = False Then obj.UniqueIndetifier = ""
        Else
            For i As Integer = 1 To obj.GetNoOfSubProducts
                obj.GetSubProductInfoBySeqNo(i).Reset()
            Next
        End If
    End Sub
    Public Function CheckVersionNo() As Boolean
        ' Only the text before the null terminator is compared, so trailing array contents beyond
        ' it do not matter.
        If Not GetStringFromCharArray(objCurrentSubProduct.VersionNo) = GetStringFromCharArray(objRequestData.VersionNo) Then
            RemoveUniqueID(objCurrentProduct)
            Return False
        End If
        Return True
    End Function
    Public Function CheckNoOfInstances() As Boolean
        ' Refuses when the limit is already reached, for example NoOfInstance 2 with 2 running; a
        ' limit of 0 refuses every request.
        If objCurrentSubProduct.GetRunningInstances >= objCurrentSubProduct.NoOfInstance Then
            RemoveUniqueID(objCurrentProduct)
            Return False
        End If
        ' The slot is taken only after every check has passed, so a refusal never increments the
        ' count and never adds a player.
        objCurrentSubProduct.AddRef()
        objCurrentSubProduct.AddPlayer(ReceivedPlayerID)
        Dim objPlayer As New C_Player
        objPlayer.ID = ReceivedPlayerID
        objPlayer.objProduct = objCurrentProduct
        objPlayer.objSubProduct = objCurrentSubProduct
        ' Recording the client here lets DisconnectClientByID later find it by ID and release this
        ' slot.
        clMainPlayer.Add(objPlayer)
        ' The running count passed here is read after AddRef, so it already includes the new
        ' instance.
        RaiseEvent ApplicationConnected(objCurrentProduct.ProductID, objCurrentSubProduct.SubProductID, GetStringFromCharArray(objRequestData.UniqueIdentifier), ReceivedPlayerID, objCurrentSubProduct.GetRunningInstances)
        objValidator.AppCon(objCurrentProduct.ProductID, objCurrentSubProduct.SubProductID, GetStringFromCharArray(objRequestData.UniqueIdentifier), ReceivedPlayerID, objCurrentSubProduct.GetRunningInstances)
        Return True
    End Function
    Public Sub WriteLog(ByVal Log As String)
        ' Each entry is framed by separator lines and flushed at once, so the log stays current
        ' even if the process stops unexpectedly.
        objWriter.WriteLine("**********************")
        objWriter.WriteLine(Log)
        objWriter.WriteLine("**********************")
        objWriter.Flush()
    End Sub
End Module
