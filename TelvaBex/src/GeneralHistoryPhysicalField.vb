''' <summary>
''' تعريف حقل من حقول التاريخ المرضي والفحص السريري
''' </summary>
Public Class GeneralHistoryPhysicalField

    ''' <summary>
    ''' These are plain settable properties with no validation. Any of them may be Nothing until
    ''' assigned.
    ''' </summary>
    Public Property Key As String

    Public Property EditorName As String

    Public Property Caption As String

    Public Property SectionNo As Integer

    Public Property IsProfile As Boolean

    Public Property Kind As String

    Public Property Options As String()

    Public Property ExclusiveOption As String

End Class
