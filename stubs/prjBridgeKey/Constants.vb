' Stand-in for the constants of the maker's key library, only so that Imports prjBridgeKey.Constants
' resolves. None of its members is used.
Public NotInheritable Class Constants
End Class
