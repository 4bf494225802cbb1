' Shared state: the active validator, loaded license info, and log folder.
Imports LicenseControllerServer.C_Validator

Module modCommon
    Public objValidator As C_Validator
    Public objLicenseInfo As C_LicenseInfo = Nothing

    Public APP_PATH As String = IO.Directory.GetCurrentDirectory & "\"
End Module
