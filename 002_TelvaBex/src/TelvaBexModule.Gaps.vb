Partial Module TelvaBexModule
    ''' <summary>
    ''' The two product names SystemTypeName takes. Each is the name its product's application and
    ''' registry database carry (TelvaBex / A_TelvaBex, PelvatixSystem / A_PelvatixSystem), so a company
    ''' database name that contains one tells the product.
    ''' </summary>
    Public Const SilaName As String = "TelvaBex"
    Public Const PelvatixName As String = "PelvatixSystem"
End Module
