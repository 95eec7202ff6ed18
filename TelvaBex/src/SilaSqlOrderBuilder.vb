' BuildOrderClause turns the plan's sort list into an ORDER BY clause. It returns the caller's
' default order when there are no sorts or when none survive filtering.
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaSqlOrderBuilder
    Private Sub New()
    End Sub

    Public Shared Function BuildOrderClause(plan As SilaQueryPlan, defaultOrder As String, fieldMap As Dictionary(Of String, String)) As String
        If plan Is Nothing OrElse plan.Sort Is Nothing OrElse plan.Sort.Count = 0 Then
            Return "ORDER BY " & defaultOrder
        End If

        Dim parts As New List(Of String)()
        For Each sort In plan.Sort
            If sort Is Nothing OrElse String.IsNullOrWhiteSpace(sort.Field) Then Continue For

            ' The lookup key is lower-cased, so a map that uses the default comparer matches only
            ' lower-case keys.
            Dim key As String = sort.Field.Trim().ToLowerInvariant()
            Dim mappedField As String = ""
            If fieldMap IsNot Nothing AndAlso fieldMap.ContainsKey(key) Then
                mappedField = fieldMap(key)
            ElseIf fieldMap IsNot Nothing AndAlso fieldMap.Count > 0 Then
                Continue For
            Else
                mappedField = sort.Field.Trim()
                If Not Regex.IsMatch(mappedField, "^[\w\.\[\]]+$") Then Continue For
            End If

            Dim rawDirection As String = (If(sort.Direction, "desc")).Trim().ToLowerInvariant()
            ' A null direction, or anything but asc such as "ascending", becomes desc. For
            ' example, Field " Total " with Direction "ASC" and the map total→t.Total gives "ORDER
            ' BY t.Total asc".
            If rawDirection <> ("asc") Then rawDirection = "desc"

            parts.Add(mappedField & " " & rawDirection)
        Next

        If parts.Count = 0 Then
            Return "ORDER BY " & defaultOrder
        End If
        Return "ORDER BY " & String.Join(", ", parts.ToArray())
    End Function
End Class
