' Holds the filter values of one final-accounts run and turns them into report subtitle text. The
' constructor keeps the dates only when they arrive as DateTime. It also builds a dimension line
' once from the cost center, project and branch suffix. Subtitle picks a point-in-time or a period
' heading by statement and appends that line when it is not empty.
Imports System.Globalization

Friend NotInheritable Class SilaFinalAccountsOutputContext

    Private ReadOnly _searchedOn As DateTime
    Private ReadOnly _dimensions As String

    Friend Sub New(fromValue As Object, toValue As Object,
                   costCenter As Long, project As Long, branch As Long,
                   costCenterName As String, projectName As String, branchSuffix As String,
                   companyName As String, searchedOn As DateTime)
        ' Any other input, such as DBNull or a string, leaves the date as Nothing, and Subtitle
        ' treats it as absent.
        If TypeOf fromValue Is DateTime Then FromDate = CType(fromValue, DateTime)
        If TypeOf toValue Is DateTime Then ToDate = CType(toValue, DateTime)
        Me.CostCenterId = costCenter
        Me.ProjectId = project
        Me.BranchId = branch
        Me.Company = companyName
        _searchedOn = searchedOn

        Dim dimensions As New List(Of String)()
        ' A non-zero id needs a non-null name, because the name is trimmed without a null check.
        If costCenter <> 0 Then dimensions.Add("مركز التكلفة: " & costCenterName.Trim())
        If project <> 0 Then dimensions.Add("المشروع: " & projectName.Trim())
        If Not String.IsNullOrWhiteSpace(branchSuffix) Then dimensions.Add(branchSuffix.Trim())
        ' The parts are joined with four spaces. With no dimensions the result is an empty string,
        ' which Subtitle checks by length.
        _dimensions = String.Join("    ", dimensions)
    End Sub

    Friend ReadOnly Property FromDate As DateTime?
    Friend ReadOnly Property ToDate As DateTime?
    Friend ReadOnly Property CostCenterId As Long
    Friend ReadOnly Property ProjectId As Long
    Friend ReadOnly Property BranchId As Long
    Friend ReadOnly Property Company As String

    Friend Function Subtitle(statement As SilaFinalAccountsStatement) As String
        Dim text As String
        If statement = SilaFinalAccountsStatement.BalanceSheet Then
            ' With no end date, the balance sheet falls back to the search time, always printed as
            ' yyyy-MM-dd.
            text = "في تاريخ: " & ToDate.GetValueOrDefault(_searchedOn).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Else
            text = "عن الفترة"
            ' Both dates must be present. With only one, the heading stays the bare period caption
            ' with no dates.
            If FromDate.HasValue AndAlso ToDate.HasValue Then
                text &= " من تاريخ: " & FromDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) &
                    "  إلى تاريخ: " & ToDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            End If
        End If

        If _dimensions.Length = 0 Then Return text
        Return text & Environment.NewLine & _dimensions
    End Function

End Class
