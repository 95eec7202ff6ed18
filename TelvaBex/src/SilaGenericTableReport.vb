''' <summary>
''' Stores the settings and content of one table report as plain properties with no logic: headings,
''' column and row lists, metadata lines, row-count and truncation figures, footer content and
''' styling flags.
''' </summary>
Public Class SilaGenericTableReport

        Public Property Title As String = "نتيجة الاستعلام"
        Public Property Subtitle As String = ""
        ''' <summary>
        ''' Set in local time when the object is created, so it holds construction time unless
        ''' reassigned.
        ''' </summary>
        Public Property ExecutedAt As DateTime = DateTime.Now
        Public Property Caption As String = ""
        Public Property FileName As String = "sila_result.pdf"

        Public Property Columns As New List(Of TelvaBex.SilaGenericTableColumn)
        Public Property Rows As New List(Of TelvaBex.SilaGenericTableRow)

        Public Property MetadataLines As New List(Of String)

        Public Property SourceRowCount As Integer = 0
        ''' <summary>
        ''' Nothing means no cap is recorded; these three values are not computed from Rows here.
        ''' </summary>
        Public Property AppliedRowCap As Integer? = Nothing
        Public Property WasTruncated As Boolean = False


        Public Property FooterTitle As String = ""
        Public Property FooterItems As New List(Of TelvaBex.SilaReportFooterItem)
        Public Property SuppressFooter As Boolean = False

        Public Property EmphasizeLastRow As Boolean = False
        Public Property UseGrayHeader As Boolean = False


End Class
