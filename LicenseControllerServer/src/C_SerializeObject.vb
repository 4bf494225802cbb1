#Region "Imports Directives"
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
#End Region

Public Class C_SerializeObject(Of T)
#Region "Public Methods"
    Public Function Serialize(ByVal oObject As T) As String
        ' Create an instance of the BinaryFormatter object
        Dim oBinaryFormatter As BinaryFormatter = New BinaryFormatter()
        Dim oMemoryStream As MemoryStream = New MemoryStream()

        Try

            ' Serialize the object into the stream
            oBinaryFormatter.Serialize(oMemoryStream, oObject)

            ' Convert the stream into base64 String
            Return Convert.ToBase64String(oMemoryStream.ToArray())

        Catch
            ' Error, return empty string
            Return String.Empty

        Finally
            ' close the stream
            oMemoryStream.Close()
        End Try

    End Function

    ' return T class
    ' deserialize object from a base64 String
    Friend Function Deserialize(ByVal sString As String) As T

        Dim oBinaryFormatter As BinaryFormatter = New BinaryFormatter()
        Dim oMemoryStream As MemoryStream = New MemoryStream(Convert.FromBase64String(sString))
        Try

            ' Deserialize the object from the stream and
            ' return the actual object cast to the T object
            Return DirectCast(oBinaryFormatter.Deserialize(oMemoryStream), T)

        Finally
            If Not oMemoryStream Is Nothing Then
                ' close the stream
                oMemoryStream.Close()
            End If
        End Try
    End Function
#End Region
End Class
