''' <summary>
''' Converts text to hexadecimal and back, using two hex digits per character. Data_Asc_Hex writes
''' each character's code and Data_Hex_Asc reads the pairs back, so "AZ" gives "415A" and "415A"
''' gives "AZ".
''' </summary>
Public Class C_HexConverter

    Public Function Data_Hex_Asc(ByVal Data As String) As String
        Dim AFormat As String
        Dim result_Data As String
        Dim byteHEX As Byte

        AFormat = ""
        result_Data = ""

        Do While (Data.Length > 0)
            ' Reads two digits at a time, so an input of odd length throws on its last Substring.
            byteHEX = Convert.ToUInt32(Data.Substring(0, 2), 16)
            AFormat = Convert.ToChar(byteHEX).ToString
            result_Data = result_Data & AFormat
            Data = Data.Substring(2, Data.Length - 2)
        Loop

        Return result_Data
    End Function


    Public Function Data_Asc_Hex(ByVal Data As String) As String
        Dim AFormat As String
        Dim result_Data As String
        AFormat = ""
        result_Data = ""

        Do While (Data.Length > 0)
            ' PadLeft keeps one-digit codes two wide, so a tab (9) becomes "09" and the pairs stay
            ' aligned for decoding.
            AFormat = Hex(Asc(Data.Substring(0, 1).ToString)).PadLeft(2, "0"c)
            result_Data = result_Data & AFormat
            Data = Data.Substring(1, Data.Length - 1)
        Loop

        Return result_Data
    End Function
End Class
