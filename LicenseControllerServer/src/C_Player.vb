''' <summary>
''' Links a player ID to its product and sub-product.
''' </summary>
Public Class C_Player
    Public objProduct As C_Products
    Public objSubProduct As C_SubProducts
    Public ID As Long   'PlayerID
End Class
