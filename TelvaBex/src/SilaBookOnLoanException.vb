''' <summary>سحب الكتاب بينما يتوسط في حركة</summary>
Public NotInheritable Class SilaBookOnLoanException
    Inherits InvalidOperationException

    Public ReadOnly SheetID As Long
    Public ReadOnly BranchName As String

    Public Sub New(sheetIdValue As Long, branchNameValue As String)
        MyBase.New(VelratoDocumentNumbering.LoanSentence(branchNameValue))
        SheetID = sheetIdValue
        ' A null name is stored as empty and trimmed, but the message is built from the value
        ' exactly as it was passed.
        BranchName = If(branchNameValue, "").Trim()
    End Sub
End Class
