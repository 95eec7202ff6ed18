Imports System.Collections.Generic

''' <summary>نتيجة خطوة واحدة من خطوات الإصلاح.</summary>
Public NotInheritable Class VelratoWebRepairStep
    Public Property Caption As String = ""
    ''' <summary>done | skipped | failed</summary>
    Public Property State As String = "done"
    Public Property Detail As String = ""

    Public ReadOnly Property Line As String
        Get
            Dim tag As String
            ' Any State other than "failed" or "skipped", including an empty one, is shown as
            ' done.
            Select Case State
                Case "failed" : tag = "تعذّر"
                Case "skipped" : tag = "أُجّل"
                Case Else : tag = "تم"
            End Select
            ' Detail is added only when it has visible text, so Caption "Copy", State "failed",
            ' Detail "" gives "Copy — تعذّر".
            Return Caption & " — " & tag & If(String.IsNullOrWhiteSpace(Detail), "", ": " & Detail)
        End Get
    End Property
End Class

''' <summary>الخطوات المنفذة في الإصلاح.</summary>
Public NotInheritable Class VelratoWebRepairReport
    Public Property Steps As New List(Of VelratoWebRepairStep)
    Public Property Ok As Boolean
    Public Property Summary As String = ""

    Public Function AddStep(caption As String, state As String, detail As String) As VelratoWebRepairStep
        ' A Nothing detail is stored as an empty string, while state is stored unchecked.
        Dim s = New VelratoWebRepairStep With {.Caption = caption, .State = state, .Detail = If(detail, "")}
        Steps.Add(s)
        Return s
    End Function

    Public Function SummaryLine() As String
        ' Joins each step's Line in the order steps were added, and returns an empty string when
        ' there are no steps.
        Return String.Join(" | ", Steps.Select(Function(s) s.Line).ToList())
    End Function
End Class
