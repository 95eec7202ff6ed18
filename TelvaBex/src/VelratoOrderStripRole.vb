''' <summary>Where the open document stands in its order chain, for the order strip.</summary>
Public Enum VelratoOrderStripRole
    Order
    Predecessor
    Target
End Enum
