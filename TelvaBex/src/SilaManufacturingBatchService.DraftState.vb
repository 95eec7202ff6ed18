Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaManufacturingBatchService

    ' Reads a saved manufacturing draft again (as the memo loads it) with the unit and store names
    ' of its outputs that the given name maps do not hold yet, for the form to bind before approval.
    Public Shared Function ReadDraftState(ByVal connectionString As String, ByVal invoice As Long, ByVal sheet As Long,
                                          ByVal knownUnits As IDictionary(Of Long, String), ByVal knownStores As IDictionary(Of Long, String),
                                          ByRef draft As VelratoManufacturingBatchDocument,
                                          ByRef names As Tuple(Of Dictionary(Of Long, String), Dictionary(Of Long, String))) As Boolean
        draft = Load(connectionString, invoice, sheet)
        Dim units As New Dictionary(Of Long, String)()
        Dim stores As New Dictionary(Of Long, String)()
        Dim outputs = draft.Outputs
        Using con As New SqlConnection(connectionString)
            con.Open()
            ReadNames(con, "TblUnity", "Unit", outputs.Select(Function(o) o.UnitID), knownUnits, units)
            ReadNames(con, "TblStore", "Store", outputs.Select(Function(o) o.StoreID), knownStores, stores)
        End Using
        names = Tuple.Create(units, stores)
        Return True
    End Function

    ' Table and column prefix come from the two fixed calls above; the ids go as parameters.
    Private Shared Sub ReadNames(ByVal con As SqlConnection, ByVal table As String, ByVal prefix As String, ByVal ids As IEnumerable(Of Long),
                                 ByVal known As IDictionary(Of Long, String), ByVal found As Dictionary(Of Long, String))
        Dim missing = ids.Where(Function(id) id > 0 AndAlso (known Is Nothing OrElse Not known.ContainsKey(id))).Distinct().ToList()
        If missing.Count = 0 Then Return
        Dim values As New List(Of Object)()
        For i = 0 To missing.Count - 1
            values.Add("@id" & i.ToString(CultureInfo.InvariantCulture))
            values.Add(missing(i))
        Next
        Dim sql = "SELECT " & prefix & "ID," & prefix & "Name FROM dbo." & table & " WHERE " & prefix & "ID IN(" &
                  String.Join(",", values.Where(Function(v, i) i Mod 2 = 0)) & ")"
        For Each row As DataRow In Query(con, Nothing, sql, values.ToArray()).Rows
            found(Convert.ToInt64(row(0))) = Convert.ToString(row(1))
        Next
    End Sub

End Class
