''' <summary>
''' مواصفة رسم بياني: نوعه وعنوانه وأعمدة التسميات والقيم.
''' </summary>
Public NotInheritable Class SilaAiChartSpec
    ''' <summary>نوع الرسم (الافتراضي column).</summary>
    Public Property Kind As String = "column"

    ''' <summary>عنوان الرسم اختياريًا.</summary>
    Public Property Title As String = ""

    ''' <summary>فهرس عمود التسميات.</summary>
    Public Property LabelColumn As Integer

    ''' <summary>فهارس أعمدة القيم.</summary>
    Public Property ValueColumns As New List(Of Integer)

    ''' <summary>الحد الأقصى للنقاط.</summary>
    Public Property MaxPoints As Integer = 15
End Class
