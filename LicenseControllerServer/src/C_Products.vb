''' <summary>
''' Holds one licensed product from the LDF and the applications listed under it. The loaders get it
''' from objLicenseInfo.AddNewProduct, set its ID, name and time-bound key, and then call
''' AddSubProduct once per APP element and fill in the object it returns. Lookups walk the 1-based
''' collection either by position or by SubProductID. CheckProductTimeBoundKey hands the product's
''' key to the key library.
''' </summary>
Public Class C_Products

    ''' <summary>
    ''' VB Collection, indexed from 1.
    ''' </summary>
    Private clSubProducts As Collection
    Private m_ProductID As Integer
    Private m_ProductName As String
    Private m_TimeBoundKey As String
    Private m_UniqueIndentifer As String

#Region "Perperities"

    Property ProductID() As Integer
        Set(ByVal value As Integer)
            m_ProductID = value
        End Set
        Get
            Return m_ProductID
        End Get
    End Property

    Property ProductName() As String
        Set(ByVal value As String)
            m_ProductName = value
        End Set
        Get
            Return m_ProductName
        End Get
    End Property

    Property TimeBoundKey() As String
        Set(ByVal value As String)
            m_TimeBoundKey = value
        End Set
        Get
            Return m_TimeBoundKey
        End Get
    End Property

    ReadOnly Property GetNoOfSubProducts() As Integer
        Get
            Return clSubProducts.Count
        End Get

    End Property

    ''' <summary>
    ''' id is a 1-based position, not a SubProductID, and a position outside the collection throws.
    ''' </summary>
    Public Function GetSubProductInfoBySeqNo(ByVal id As Integer) As C_SubProducts

        Return clSubProducts(id)

    End Function


    ''' <summary>
    ''' Returns the first sub-product whose ID matches, or Nothing. For example, product 10 in the
    ''' test LDF holds IDs 1 and 2, so asking for ID 3 gives Nothing.
    ''' </summary>
    Public Function GetSubProductByID(ByVal ID As Integer) As C_SubProducts

        Dim count As Integer
        Dim objSubProduct As C_SubProducts
        Dim SubProduct As C_SubProducts

        SubProduct = Nothing

        For count = 1 To clSubProducts.Count
            objSubProduct = clSubProducts(count)

            If objSubProduct.SubProductID = ID Then
                SubProduct = clSubProducts(count)
                Exit For
            End If
            objSubProduct = Nothing
        Next
        Return SubProduct
    End Function


    Public Property UniqueIndetifier() As String
        Get
            Return m_UniqueIndentifer
        End Get
        Set(ByVal value As String)
            m_UniqueIndentifer = value
        End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        clSubProducts = New Collection
    End Sub

#End Region

    ''' <summary>
    ''' The new sub-product is empty and already stored, so the caller fills its fields after it has
    ''' been added.
    ''' </summary>
    Public Function AddSubProduct() As C_SubProducts
        Dim objSubproducts As C_SubProducts

        objSubproducts = New C_SubProducts
        clSubProducts.Add(objSubproducts)

        Return objSubproducts
    End Function

    ''' <summary>
    ''' Returns 1 if the library accepts TimeBoundKey for "IRIS" together with the disk licence
    ''' number, and 0 otherwise; the clsKeyGenerator shown refuses every key.
    ''' </summary>
    Public Function CheckProductTimeBoundKey() As Integer
        Dim flagMessage As String = ""
        Dim kg As New prjBridgeKey.clsKeyGenerator

        ' flagMessage receives the library's message but is not used afterwards.
        If (kg.CheckKeyEx_Bridge("IRIS", TimeBoundKey, kg.LicenseNumber_HDD, flagMessage, True)) = False Then
            Return 0
        End If
        Return 1
    End Function


End Class
