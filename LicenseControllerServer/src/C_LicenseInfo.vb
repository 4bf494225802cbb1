''' <summary>
''' Holds one license's mechanism, master key and custom value, plus a collection of product
''' entries, and answers whether a product and sub-product pair is licensed. Products enter only
''' through AddNewProduct, and lookups scan that collection by position or by ProductID.
''' CheckValidity chains GetProductByID, the product's time check and its sub-product lookup.
''' </summary>
Public Class C_LicenseInfo

    Private clProducts As Collection
    Private m_Mechanism As Integer
    Private m_MasterKey As String
    Private m_CustomValue As String

#Region "Properities"

    Property Mechanism As Integer
        Set(ByVal value As Integer)
            m_Mechanism = value
        End Set
        Get
            Return m_Mechanism
        End Get
    End Property

    Property MasterKey As String   'Key-ID
        Set(ByVal value As String)
            m_MasterKey = value
        End Set
        Get
            Return m_MasterKey
        End Get
    End Property

    Property GetCustomValue As String
        Set(ByVal value As String)
            m_CustomValue = value
        End Set
        Get
            Return m_CustomValue
        End Get
    End Property

    ''' <summary>
    ''' Duplicate ProductIDs are counted separately, since AddNewProduct never checks for them.
    ''' </summary>
    ReadOnly Property GetNoOfProducts As Integer
        Get
            Return clProducts.Count
        End Get
    End Property

#End Region

#Region "Method"

    ''' <summary>
    ''' Appends an empty product and returns it so the caller can fill in its fields.
    ''' </summary>
    Public Function AddNewProduct() As C_Products
        Dim objProduct As C_Products

        objProduct = New C_Products
        clProducts.Add(objProduct)
        Return objProduct
    End Function

    ''' <summary>
    ''' Indexes by 1-based position in insertion order, not by ProductID, so the first product added
    ''' is 1.
    ''' </summary>
    Public Function GetProductInfoBySeqNo(ByVal id As Integer) As C_Products
        Return clProducts(id)
    End Function

    ''' <summary>
    ''' Linear scan that returns the first product whose ProductID matches, or Nothing if none does;
    ''' later duplicates are never reached.
    ''' </summary>
    Public Function GetProductByID(ByVal id As Integer) As C_Products

        Dim count As Integer
        Dim Product As C_Products
        Dim objProduct As C_Products

        objProduct = Nothing

        For count = 1 To clProducts.Count
            Product = clProducts(count)

            If Product.ProductID = id Then
                objProduct = clProducts(count)
                Exit For
            End If
            Product = Nothing
        Next

        Return objProduct
    End Function

    ''' <summary>
    ''' Unlike GetProductByID, gathers every match into a new collection, which is empty when
    ''' nothing matches.
    ''' </summary>
    Public Function GetProductsCollectionByID(ByVal ID As Integer) As Collection

        Dim count As Integer
        Dim Product As C_Products
        Dim coll As New Collection

        For count = 1 To clProducts.Count

            Product = clProducts(count)
            If Product.ProductID = ID Then
                coll.Add(clProducts(count))
            End If
            Product = Nothing
        Next

        Return coll
    End Function

#End Region

#Region "Constructor"

    Sub New()
        clProducts = New Collection
    End Sub

#End Region

#Region "License Check"

    ''' <summary>
    ''' Returns Error_CODE.S_OK (1) only when the product exists, its time check is non-zero and it
    ''' lists the sub-product; each failure returns 0. For example, a known product whose
    ''' CheckProductTimeBoundKey gives 0 returns 0 before any sub-product lookup.
    ''' </summary>
    Public Function CheckValidity(ByVal ProductID As Integer, ByVal SubProductID As Integer, ByVal VersionNO As Integer) As Integer
        Dim rValue As Integer = 0

        Dim objProduct As C_Products = Nothing
        Dim Subproduct As C_SubProducts = Nothing

        ' Only the first product with this ID is checked.
        objProduct = GetProductByID(ProductID)

        If IsNothing(objProduct) Then Return rValue

        '"To check the Time".
        If (objProduct.CheckProductTimeBoundKey = 0) Then Return rValue

        '"To check the Sub-Product".
        Subproduct = objProduct.GetSubProductByID(SubProductID)
        If IsNothing(Subproduct) Then Return rValue

        Return Error_CODE.S_OK

    End Function

#End Region

    Private Enum Error_CODE
        S_OK = 1
        PRODUCT_NOT_LISTED = 2
        PRODUCT_TIME_NOT_VALID = 3
        SUB_PRODUCT_NOT_LISTED = 4
        SUB_PRODUCT_NOT_VALID = 5
    End Enum

End Class
