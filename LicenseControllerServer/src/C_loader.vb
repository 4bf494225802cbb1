Imports System.Xml

Public Class C_loader


    Dim objLDF As XmlDocument
    Dim oMasterInfo As XmlNodeList = Nothing

    Function LoadXML() As Integer

        Dim objXMLProduct As XmlElement
        Dim objProduct As C_Products
        Dim objXMLSubProduct As XmlElement
        Dim objSubproduct As C_SubProducts

        objLDF = New XmlDocument
        objLDF.Load("C:\Product.xml")
        '"To get the Master Key from the LDF File"

        objLicenseInfo = New C_LicenseInfo
        '----------To Read the Elements of LDF File----------
        For Each objXMLMaster As XmlElement In objLDF.GetElementsByTagName("LDF")
            '"To get the MECHANISM AND the key From the LDF File"
            With objLicenseInfo
                .Mechanism = objXMLMaster.GetAttribute("MECHANISM")
                .MasterKey = objXMLMaster.GetAttribute("MASTERKEYID")

                '"To get the CUSTOMID FROM the LDF File"
                If Not IsNothing(objXMLMaster.GetAttribute("CUSTOMID")) Then
                    .GetCustomValue = objXMLMaster.GetAttribute("CUSTOMID")
                Else
                    MsgBox("Please Get the new LDF file")
                    Return -1
                End If
            End With

            For Each objXMLProduct In objXMLMaster.GetElementsByTagName("PRODUCT")
                objProduct = objLicenseInfo.AddNewProduct()

                With objProduct
                    .ProductID = objXMLProduct.GetAttribute("ID")
                    .ProductName = objXMLProduct.GetAttribute("NAME")
                    .TimeBoundKey = objXMLProduct.GetAttribute("LICENSEKEY")
                End With

                '"To get the SUB-Product FROM the LDF File"
                For Each objXMLSubProduct In objXMLProduct.GetElementsByTagName("APP")
                    objSubproduct = objProduct.AddSubProduct()

                    With objSubproduct
                        .SubProductID = objXMLSubProduct.GetAttribute("ID")
                        .SubProductName = objXMLSubProduct.GetAttribute("NAME")
                        .VersionNo = objXMLSubProduct.GetAttribute("VERSIONNO")
                        .NoOfInstance = objXMLSubProduct.GetAttribute("INSTANCES")
                    End With
                Next
            Next
        Next

    End Function

End Class
