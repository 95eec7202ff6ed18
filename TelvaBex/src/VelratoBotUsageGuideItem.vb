''' <summary>
''' يحدد عنصراً واحداً داخل ملف PDF الخاص بدليل استخدام البوت.
''' </summary>
Public Class VelratoBotUsageGuideItem

    Public Property SectionName As String = ""
    Public Property UserQuestion As String = ""
    Public Property InputExamples As String = ""
    Public Property ExpectedOutput As String = ""
    Public Property OutputType As String = ""
    Public Property Notes As String = ""

End Class
