Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Friend NotInheritable Class SilaReportStudioPackColumn
    ''' <summary>The column's output name.</summary>
    Public Property Name As String
    Public Property Caption As String
    ''' <summary>The expression selected inside the pack.</summary>
    Public Property Sql As String
    Public Property Type As String = "text"
    Public Property Kind As SilaReportStudioSqlGuard.MeasureKind = SilaReportStudioSqlGuard.MeasureKind.None
    Public Property Role As SilaReportStudioSqlGuard.ColumnRole = SilaReportStudioSqlGuard.ColumnRole.None
    ''' <summary>
    ''' An amount column is left out for a user who may not view amounts.
    ''' </summary>
    Public Property Amount As Boolean
    ''' <summary>Sources read by the expression; all must exist for the column to be shown.</summary>
    Public Property Probes As String()()
    Public Property Note As String = ""
End Class

''' <summary>A built pack: the SELECT text and its parameters.</summary>
Friend NotInheritable Class SilaReportStudioPackSql
    Public Property Text As String
    ''' <summary>
    ''' Filled by the pack's BuildTail while the pack is built.
    ''' </summary>
    Public Property Parameters As New List(Of SqlParameter)()
End Class

''' <summary>
''' A block of report data that a studio query can read by name: its columns, the report
''' flags that admit a user, and the tail that completes its SELECT.
''' </summary>
Friend NotInheritable Class SilaReportStudioPack
    Public Property Name As String
    Public Property Title As String
    Public Property Grain As String
    Public Property Notes As New List(Of String)
    Public Property ReportFlags As String()
    Public Property IsDimension As Boolean
    Public Property KeyColumn As String = ""
    ''' <summary>Whether the run's period is passed to this pack when it is built.</summary>
    Public Property UsesPeriod As Boolean
    ''' <summary>Every column of the pack; what a user sees is chosen by Columns.</summary>
    Public Property AllColumns As New List(Of SilaReportStudioPackColumn)
    ''' <summary>Builds the part of the query after the column list, adding its parameters under the given prefix.</summary>
    Public Property BuildTail As Func(Of VelratoReportStudioContext, Date?, Date?, String, List(Of SqlParameter), String)
    Public Property GroupBy As String = ""

    ''' <summary>May this user enter the pack at all? True when one of its flags is inside his scope.</summary>
    Friend Function Allowed(ByVal ctx As VelratoReportStudioContext) As Boolean
        ' A missing context, or a pack with no flags, is never allowed.
        Return ctx IsNot Nothing AndAlso ReportFlags.Any(Function(flag) ctx.ReportAllowed(flag))
    End Function

    ''' <summary>The columns that may be shown to this user: amount columns only when he may view
    ''' amounts, and each column only where all of its probed sources exist for him.</summary>
    Friend Function Columns(ByVal ctx As VelratoReportStudioContext) As List(Of SilaReportStudioPackColumn)
        ' Whether amounts may be viewed does not depend on the context passed in.
        Dim amounts As Boolean = SilaInventoryReportQueryPolicy.CanViewAmounts()
        ' A column with no probes is always kept. Each probe passes its first two entries to
        ' Exists, and the column is kept only if every probe passes.
        Return AllColumns.Where(Function(column) (amounts OrElse Not column.Amount) AndAlso
            (column.Probes Is Nothing OrElse column.Probes.All(Function(probe) VelratoReportStudioColumnProbe.Exists(ctx, probe(0), probe(1))))).ToList()
    End Function

    ''' <summary>Produces the pack's own query; its parameters carry a per-pack prefix
    ''' so that packs do not collide when they are joined as CTEs.</summary>
    Friend Function Build(ByVal ctx As VelratoReportStudioContext, ByVal fromDate As Date?, ByVal toDate As Date?) As SilaReportStudioPackSql
        Dim result As New SilaReportStudioPackSql()
        Dim query As New StringBuilder("SELECT ")
        ' Columns keep the order of AllColumns, and each is selected under its Name.
        query.Append(String.Join(", ", Columns(ctx).Select(Function(column) column.Sql & " AS " & column.Name)))
        query.Append(" ")
        ' For a pack named "sales" the prefix is "@pk_sales_".
        query.Append(BuildTail(ctx, fromDate, toDate, "@pk_" & Name & "_", result.Parameters))
        ' An empty GroupBy adds no grouping.
        If GroupBy <> "" Then query.Append(" GROUP BY ").Append(GroupBy)
        result.Text = query.ToString()
        Return result
    End Function
End Class
