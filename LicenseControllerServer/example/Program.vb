' Hosts the licence controller: LicenseControllerHost <LDF path> <address> <port>
Module Program

    ''' <summary>
    ''' WithEvents ties the Handles clauses below to whichever C_Validator is assigned here, so the
    ''' handlers print that validator's events from the moment it is assigned.
    ''' </summary>
    Private WithEvents validator As C_Validator

    Function Main(ByVal args() As String) As Integer
        If args.Length < 3 Then
            Console.WriteLine("Usage: LicenseControllerHost <LDF path> <address> <port>")
            ' Exit code 2 marks a usage error, 1 a failed init and 0 a normal stop.
            Return 2
        End If
        validator = New C_Validator
        ' Both properties must be set before init, which reads them when it hosts the socket
        ' server. CInt throws on a non-numeric port.
        validator.IPAddress = args(1)
        validator.PortNo = CInt(args(2))
        Dim result As Integer = validator.init(args(0), C_Validator.CommunicationType.SOCKET)
        Console.WriteLine("init: " & result)
        ' Any result but S_OK (1) ends the program; init starts no timers in that case.
        If result <> 1 Then Return 1

        Console.WriteLine("Serving on " & args(1) & ":" & args(2) & ". Press Enter to stop.")
        ' The cycle and hardware timers keep running on thread-pool threads while this waits.
        Console.ReadLine()
        validator.CloseLicenseController()
        Return 0
    End Function

    Private Sub OnApplicationConnected(ByVal ProductID As Integer, ByVal SubProductID As Integer, ByVal UniqueID As String, ByVal PlayerID As Long, ByVal NoOfInstance As Integer) Handles validator.ApplicationConnected
        Console.WriteLine("ApplicationConnected: product " & ProductID & ", application " & SubProductID & ", unique ID " & UniqueID & ", client " & PlayerID & ", instances " & NoOfInstance)
    End Sub

    Private Sub OnApplicationDisConnected(ByVal ProductID As Integer, ByVal SubProductID As Integer, ByVal UniqueID As String) Handles validator.ApplicationDisConnected
        Console.WriteLine("ApplicationDisConnected: product " & ProductID & ", application " & SubProductID & ", unique ID " & UniqueID)
    End Sub

    ''' <summary>
    ''' Raised when the three-minute dongle check fails.
    ''' </summary>
    Private Sub OnHardwareRemoved() Handles validator.HardwareRemoved
        Console.WriteLine("HardwareRemoved")
    End Sub

End Module
