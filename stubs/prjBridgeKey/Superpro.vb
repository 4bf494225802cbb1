' Stand-in for the SuperPro hardware key (dongle) API of the maker's key library. No key is
' attached to this machine: set-up calls succeed, the unit is never found, and reads and queries
' fail without touching their outputs.
Public Class Superpro

    Private Const SP_SUCCESS As Short = 0
    Private Const SP_UNIT_NOT_FOUND As Short = 3

    Public Function RNBOsproFormatPacket(ByVal packetSize As Integer) As Short
        Return SP_SUCCESS
    End Function

    Public Function RNBOsproInitialize() As Short
        Return SP_SUCCESS
    End Function

    Public Function RNBOsproSetContactServer(ByVal serverName As String) As Short
        Return SP_SUCCESS
    End Function

    Public Function RNBOsproFindFirstUnit(ByVal developerID As Integer) As Short
        Return SP_UNIT_NOT_FOUND
    End Function

    Public Function RNBOsproExtendedRead(ByVal address As Integer, ByRef data As Integer, ByVal accessCode As Integer) As Short
        Return SP_UNIT_NOT_FOUND
    End Function

    Public Function RNBOsproQuery(ByVal address As Integer, ByVal queryData() As Byte, ByVal response() As Byte, ByRef response32 As Long, ByVal length As Integer) As Short
        Return SP_UNIT_NOT_FOUND
    End Function

End Class
