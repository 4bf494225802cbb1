' Loads a license definition file into the shared license info, can host a TCP server, then runs
' two timers until shutdown. init must come first: it opens the log, publishes this instance,
' parses the file and, only when loading and any hosting succeed, starts a three-minute dongle
' check and a one-second request cycle. AuthorizeMe copies a client's identifiers into the shared
' request record and returns the result of license validation. AppCon and AppDis turn connection
' changes into events. CloseLicenseController stops the server and both timers.
Option Strict Off
Option Explicit On

Imports System.Convert
Imports prjBridgeKey.Constants
Imports prjBridgeKey
Imports System.Runtime.InteropServices

''' <summary>
''' AutoDual gives COM clients a generated dual interface over the public members.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class C_Validator

    ''' <summary>
    ''' Created by init; fires every 180000 ms (three minutes) to recheck the dongle.
    ''' </summary>
    Private oHardwareTimer As System.Timers.Timer
    ''' <summary>
    ''' Created by init; fires every 1000 ms to run ProcessCycle.
    ''' </summary>
    Private oCycleTimer As System.Timers.Timer

    Public Event ApplicationConnected(ByVal ProuductID As Integer, ByVal SubProductID As Integer, ByVal UniqueID As String, ByVal PlayerID As Long, ByVal NoOfInstance As Integer)
    Public Event ApplicationDisConnected(ByVal ProuductID As Integer, ByVal SubProductID As Integer, ByVal UniqueID As String)
    Public Event HardwareRemoved()

    Enum CommunicationType
        STANDALONE = 1
        SOCKET = 2
    End Enum
    ''' <summary>
    ''' S_OK is 1, so init signals other failures with 0, which matches no member here.
    ''' </summary>
    Enum Error_Code
        S_OK = 1
        FILE_NOT_FOUND = 2
        READING_XML_ERROR = 3
    End Enum

    Structure SEND_DATA
        Dim CanRun As Integer
        Dim Reason As String
    End Structure

    ''' <summary>
    ''' A class can raise its own events only from inside itself, so other code calls AppCon and
    ''' AppDis to fire them.
    ''' </summary>
    Sub AppCon(ByVal ProuductID As Integer, ByVal SubProductID As Integer, ByVal UniqueID As String, ByVal PlayerID As Long, ByVal NoOfInstance As Integer)
        RaiseEvent ApplicationConnected(ProuductID, SubProductID, UniqueID, PlayerID, NoOfInstance)
    End Sub

    Sub AppDis(ByVal ProductId As Integer, ByVal SubProductID As Integer, ByVal UniqueID As String)
        RaiseEvent ApplicationDisConnected(ProductId, SubProductID, UniqueID)
    End Sub

    ''' <summary>
    ''' Holds the parsed document only while LoadXML runs and is released after a successful load.
    ''' </summary>
    Private objLDF As Xml.XmlDocument

    Private m_IPAddress As String

    ''' <summary>
    ''' Must be set before init with SOCKET, or hosting is skipped.
    ''' </summary>
    Public Property IPAddress() As String
        Get
            IPAddress = m_IPAddress
        End Get
        Set(ByVal Value As String)
            m_IPAddress = Value
        End Set
    End Property

    Private m_PortNo As Integer
    Public Property PortNo() As Integer
        Get
            PortNo = m_PortNo
        End Get
        Set(ByVal Value As Integer)
            m_PortNo = Value
        End Set
    End Property

    Function init(ByVal XMLPath As String, ByVal ConnectionType As CommunicationType) As Integer
        Try
            ' Passing False overwrites the log on every init, once an earlier init's log is closed.
            If Not IsNothing(objWriter) Then objWriter.Close()
            objWriter = New System.IO.StreamWriter(APP_PATH & "HostLicense.txt", False)
            Dim ReturnValue As Integer = 0
            ' Publishes this instance through the module-level objValidator.
            objValidator = Me
            WriteLog("Init called, XML File Path : " & XMLPath)
            Dim objSerialize As New C_SerializeObject(Of String)
            Dim reader As System.IO.StreamReader = Nothing
            reader = System.IO.File.OpenText(XMLPath)
            ' The file text is deserialized into a string, and LoadXML parses that string as the
            ' license XML.
            Dim objXML As String = objSerialize.Deserialize(reader.ReadToEnd)
            reader.Close()

            ' When loading fails, init returns before hosting or starting any timer.
            ReturnValue = LoadXML(objXML)
            If ReturnValue <> Error_Code.S_OK Then
                init = ReturnValue
                Exit Function
            End If

            If ConnectionType = CommunicationType.SOCKET Then
                ' Hosting happens only with a non-empty address and a nonzero port. Otherwise
                ' ReturnValue is 0, init returns 0, and no timers start.
                ReturnValue = 0
                If (IPAddress <> "") And (PortNo <> Nothing) Then
                    ReturnValue = HostTCPServerByIP(IPAddress, PortNo, False)
                End If
                If ReturnValue <> Error_Code.S_OK Then
                    init = ReturnValue
                    Exit Function
                End If
            End If

            ' Timers start only once loading, and hosting for SOCKET, have succeeded.
            oHardwareTimer = New System.Timers.Timer
            oHardwareTimer.Interval = 180000
            ' System.Timers.Timer raises Elapsed on thread-pool threads, so handlers run off the
            ' caller's thread and a slow tick can overlap the next one.
            AddHandler oHardwareTimer.Elapsed, AddressOf Me.TimerTick
            oHardwareTimer.Start()

            oCycleTimer = New System.Timers.Timer
            oCycleTimer.Interval = 1000
            AddHandler oCycleTimer.Elapsed, AddressOf Me.ProcessCycle
            oCycleTimer.Start()

            init = Error_Code.S_OK
        Catch ex As Exception
            ' Any exception shows a message box and makes init return 0.
            MsgBox(ex.Message)
            init = 0
        End Try
    End Function

    Sub TimerTick()
        ' Each tick builds a new C_ValidateDongle. Any result other than its S_OK raises
        ' HardwareRemoved, so the event repeats every three minutes while the check keeps failing.
        If New C_ValidateDongle().validateDongle() <> C_ValidateDongle.ErrorCode.S_OK Then RaiseEvent HardwareRemoved()
    End Sub

    Sub ProcessCycle()
        ' Pending requests are handled before disconnects on each one-second cycle.
        ProcessRequest()
        ProcessDisconnect()
    End Sub

    ''' <summary>
    ''' ValidateLicense takes no arguments, so the request reaches it only through the shared
    ''' objRequestData record filled here.
    ''' </summary>
    Function AuthorizeMe(ByVal ProductID As Integer, ByVal AppID As Integer, ByVal PacketyType As Integer, ByVal VersionNo As String, ByVal UniqueIdentifier As String) As Integer
        objRequestData.ProductID = ProductID
        objRequestData.APP_ID = AppID
        objRequestData.PacketType = 1
        objRequestData.VersionNo = GetStringFromCharArray(VersionNo)
        objRequestData.UniqueIdentifier = GetStringFromCharArray(UniqueIdentifier)
        WriteLog("Application ID : " & objRequestData.APP_ID)
        WriteLog("Product ID : " & objRequestData.ProductID)
        WriteLog("Unique ID : " & objRequestData.UniqueIdentifier)
        WriteLog("Version No : " & objRequestData.VersionNo)

        AuthorizeMe = ValidateLicense()
    End Function

    ''' <summary>
    ''' Shuts the server down and stops the timers that init started. Shutdown errors are
    ''' discarded, so closing never throws.
    ''' </summary>
    Sub CloseLicenseController()
        Try
            ShutDownTCPServer()
            ' If init never created the timers, Stop throws and the catch absorbs it.
            oHardwareTimer.Stop()
            oCycleTimer.Stop()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Walks LDF, then PRODUCT, then APP elements to build products and their sub-products. For
    ''' example, one LDF holding two PRODUCT elements with one APP each gives two C_Products with
    ''' one C_SubProducts each.
    ''' </summary>
    Function LoadXML(ByVal xmldata As String) As Integer
        WriteLog("Load XML")
        objLDF = New Xml.XmlDocument
        ' With no resolver, external DTDs and entities are not fetched during parsing.
        objLDF.XmlResolver = Nothing
        WriteLog("XML file found")
        Try
            Dim x As Xml.XmlElement
            Dim y As Xml.XmlElement
            Dim z As Xml.XmlElement
            WriteLog("Loading In XML object")
            objLDF.LoadXml(xmldata)
            WriteLog("Loaded Ok")
            ' Replaces any earlier license info. A parse error partway through leaves this object
            ' partly filled.
            objLicenseInfo = New C_LicenseInfo
            For Each x In objLDF.GetElementsByTagName("LDF")
                With objLicenseInfo
                    ' GetAttribute returns an empty string for a missing attribute, so absent
                    ' values arrive as "".
                    .Mechanism = x.GetAttribute("MECHANISM")
                    .MasterKey = x.GetAttribute("MASTERKEYID")
                End With
                If Not IsNothing(x.GetAttribute("CUSTOMID")) Then
                    objLicenseInfo.GetCustomValue = x.GetAttribute("CUSTOMID")
                Else
                    MsgBox("Please Get the new LDF file")
                    LoadXML = Error_Code.READING_XML_ERROR
                    Exit Function
                End If
                ' GetElementsByTagName matches descendants at any depth, not only direct children.
                For Each y In x.GetElementsByTagName("PRODUCT")
                    Dim p As C_Products = objLicenseInfo.AddNewProduct
                    With p
                        .ProductID = y.GetAttribute("ID")
                        .ProductName = y.GetAttribute("NAME")
                        .TimeBoundKey = y.GetAttribute("LICENSEKEY")
                    End With
                    For Each z In y.GetElementsByTagName("APP")
                        Dim o As C_SubProducts = p.AddSubProduct
                        With o
                            .SubProductID = z.GetAttribute("ID")
                            .SubProductName = z.GetAttribute("NAME")
                            .VersionNo = z.GetAttribute("VERSIONNO")
                            ' Option Strict Off converts the ID strings implicitly. A non-numeric
                            ' ID throws and yields READING_XML_ERROR; VERSIONNO and INSTANCES stay text.
                            .NoOfInstance = z.GetAttribute("INSTANCES")
                        End With
                    Next
                Next
            Next
            WriteLog("XML & Structure Loaded Sucessfully")
            objLDF = Nothing
            LoadXML = Error_Code.S_OK
        Catch ex As Exception
            WriteLog("Error in XML Loading : Exception details")
            WriteLog(ex.ToString())
            WriteLog("Error Code Returned " & Error_Code.READING_XML_ERROR)
            LoadXML = Error_Code.READING_XML_ERROR
            Exit Function
        End Try
    End Function

    Dim oSuperPro1 As New Superpro

End Class
