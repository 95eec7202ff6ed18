' Finds which account trees in a project count as cost accounts and builds an extra SQL filter for
' them. ClassifiedCostTreeIds reads the distinct TreeIDs of TblQaid rows whose Del flag is not 1
' and whose sheet's DocumentType is in ExtraSheetTypes. It keeps those trees whose resolved class
' is in CostClasses, and ExtraCondition turns the kept ids into an OR clause that repeats the same
' sheet-type test. The remaining classes only hold data for an account classification request.
Imports System.Data.SqlClient
Imports System.Globalization

Friend NotInheritable Class SilaProjectCostAccounts
    Friend Shared ReadOnly CostClasses() As String = {"expense", "cost_of_revenue", "depreciation"}
    Friend Shared ReadOnly ExtraSheetTypes As String = "8,9,11"

    Private Sub New()
    End Sub

    Friend Shared Function IsCostClass(ByVal code As String) As Boolean
        ' The code is trimmed before matching, so " expense " counts. Matching is case-sensitive,
        ' and a null or blank code gives False.
        Return Not String.IsNullOrWhiteSpace(code) AndAlso CostClasses.Contains(code.Trim())
    End Function

    Friend Shared Function IsCostClassAccount(ByVal cs As String, ByVal treeId As Long) As Boolean
        If treeId <= 0L OrElse String.IsNullOrWhiteSpace(cs) Then Return False

        ' Any failure while resolving the class is reported as not a cost class rather than
        ' raised.
        Try
            Return IsCostClass(SilaAccountClassService.ResolveClassFor(cs, treeId))
        Catch
            Return False
        End Try
    End Function

    Friend Shared Function ClassifiedCostTreeIds(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal cs As String, ByVal projectId As Long) As List(Of Long)
        Dim result As New List(Of Long)()
        ' A non-positive project or a blank cs returns an empty list without touching the
        ' connection.
        If projectId <= 0L OrElse String.IsNullOrWhiteSpace(cs) Then Return result

        Try
            Dim treeIds As New List(Of Long)
            Using cmd As New SqlCommand("SELECT DISTINCT q.TreeID " _
                & "FROM dbo.TblQaid q JOIN dbo.TblSheet s ON s.SheetID=q.DocumentType " _
                & "WHERE q.ProjectID=@project AND ISNULL(q.Del,0)<>1 AND s.DocumentType IN (" & ExtraSheetTypes & ")", connection, tx)
                cmd.Parameters.Add("@project", SqlDbType.BigInt).Value = projectId
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        If Not IsDBNull(dr(0)) Then treeIds.Add(Convert.ToInt64(dr(0), CultureInfo.InvariantCulture))
                    End While
                End Using
            End Using
            For Each treeId As Long In treeIds
                If IsCostClassAccount(cs, treeId) Then result.Add(treeId)
            Next
        Catch ex As Exception
            Trace.TraceWarning("PROJECT_COST_CLASS_FAILED " & ex.GetType().Name)
            ' A failure discards any ids already kept, so callers get either the full list or an
            ' empty one.
            result.Clear()
        End Try

        Return result
    End Function

    Friend Shared Function ExtraCondition(ByVal ids As IList(Of Long), ByVal [alias] As String) As String
        ' Returning "" for no ids lets callers append the result unconditionally. For ids {5,5,7}
        ' and alias "q", the result is " OR (q.TreeID IN (5,7) AND EXISTS(...))". The leading OR
        ' means it must follow an existing condition.
        If ids Is Nothing OrElse ids.Count = 0 Then Return ""
        Return " OR (" & [alias] & ".TreeID IN (" _
            & String.Join(",", ids.Distinct().Select(Function(id) id.ToString(CultureInfo.InvariantCulture)) _
                ) & ") AND EXISTS(SELECT 1 FROM dbo.TblSheet costSheet WHERE costSheet.SheetID=" _
                & [alias] & ".DocumentType AND costSheet.DocumentType IN (" & ExtraSheetTypes & ")))"
    End Function
End Class

Public NotInheritable Class SilaAccountClassInput
    Public Property TreeID As Long
    Public Property TreeParentID As Long
    Public Property TreeNum As String = ""
    Public Property TreeName As String = ""
    Public Property TreeType As String = ""
    Public Property IsMa As Boolean = True
    Public Property IsDa As Boolean = True
    Public Property StoredClass As String = ""
    Public Property StoredManual As Boolean
End Class

Public NotInheritable Class SilaAccountClassAnchor
    Public Property TreeID As Long
    Public Property Code As String = ""
    Public Property Source As SilaAccountClassSource
End Class

Public NotInheritable Class SilaAccountClassSuggestion
    Public Property TreeID As Long
    Public Property Code As String = ""
    Public Property Source As SilaAccountClassSource
End Class

''' <summary>
''' Groups the accounts to classify with the anchor classes given for specific trees.
''' </summary>
Public NotInheritable Class SilaAccountClassRequest
    Public Property Accounts As List(Of SilaAccountClassInput) = New List(Of SilaAccountClassInput)()
    Public Property Anchors As List(Of SilaAccountClassAnchor) = New List(Of SilaAccountClassAnchor)()
    Public Property ChartMode As Integer = 2
End Class
