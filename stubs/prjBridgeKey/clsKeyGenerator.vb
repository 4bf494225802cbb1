' Stand-in for the time-bound licence key check of the maker's key library. The check stays in
' force: this stand-in refuses every key, whatever the product, key, licence number or date.
Public Class clsKeyGenerator

    ' No disk licence number is read here.
    Public ReadOnly Property LicenseNumber_HDD() As String
        Get
            Return ""
        End Get
    End Property

    Public Function CheckKeyEx_Bridge(ByVal product As String, ByVal key As String, ByVal licenseNumber As String, ByRef message As String, ByVal flag As Boolean) As Boolean
        message = "The time-bound key check is not available here, so the key for " & product & " is refused."
        Return False
    End Function

End Class
