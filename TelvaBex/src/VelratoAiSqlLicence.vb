''' <summary>
''' Maps table names to licence scopes by case-insensitive prefix and reports the first referenced
''' table whose scope the company licence does not cover. ScopeOf does the lookup, and Denial walks
''' the referenced names and asks VelratoModuleAccessService about each mapped scope. Denial returns
''' an Arabic message, or an empty string when nothing is denied.
''' </summary>
Friend NotInheritable Class VelratoAiSqlLicence
    Private Shared ReadOnly Map As New List(Of KeyValuePair(Of String, String)) From {
        New KeyValuePair(Of String, String)("TblFixedAsset", "FixedAssets"),
        New KeyValuePair(Of String, String)("TblGarmetraAmal", "WorkOrders"),
        New KeyValuePair(Of String, String)("TblManufactur", "WorkOrders"),
        New KeyValuePair(Of String, String)("TblRoom", "Rooms"),
        New KeyValuePair(Of String, String)("TblTreeCost", "CostCenters"),
        New KeyValuePair(Of String, String)("TblUserShift", "Shifts"),
        New KeyValuePair(Of String, String)("TblCrm", "CRM"),
        New KeyValuePair(Of String, String)("TblCurrency", "Currency")}

    Private Sub New()
    End Sub

    Public Shared Function ScopeOf(tableName As String) As String
        Dim name As String = If(tableName, "")
        For Each entry As KeyValuePair(Of String, String) In Map
            ' The first matching prefix wins, so a name such as TblManufacturX maps to WorkOrders;
            ' unmapped and null names give an empty scope, which Denial skips.
            If name.StartsWith(entry.Key, StringComparison.OrdinalIgnoreCase) Then Return entry.Value
        Next
        Return ""
    End Function

    Public Shared Function Denial(referenced As IEnumerable(Of String)) As String
        If referenced Is Nothing Then Return ""
        For Each tableName As String In referenced
            Dim scope As String = ScopeOf(tableName)
            If scope <> "" Then
                Dim available As Boolean
                Try
                    available = VelratoModuleAccessService.ScopeAvailable(scope)
                Catch
                    ' A failing availability check counts as unlicensed, so an exception denies
                    ' instead of allowing the table.
                    available = False
                End Try
                If Not available Then
                    Return "الجدول " & tableName & " من وحدة غير مشمولة في ترخيص الشركة."
                End If
            End If
        Next
        Return ""
    End Function

End Class
