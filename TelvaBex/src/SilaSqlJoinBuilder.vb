''' <summary>
''' Produces INNER JOIN fragments over TblFatora, TblFatoraHaraka, TblItem and TblSheet for the SQL
''' builders to concatenate. Each alias parameter goes through NormalizeAlias, so a null or blank
''' alias becomes f, h, i or s.
''' </summary>
Public NotInheritable Class SilaSqlJoinBuilder
    Private Sub New()
    End Sub

    Public Shared Function BuildSalesFatoraHarakaJoin(Optional logContext As SilaAiLogContext = Nothing) As String
        ' Aliases are fixed as f and h here. Line rows whose HideRow is 1 are dropped, while a
        ' null HideRow counts as 0 and is kept.
        Return "INNER JOIN TblFatoraHaraka h ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType AND ISNULL(h.HideRow,0)<>1"
    End Function

    Public Shared Function BuildFatoraHarakaJoin(headerAlias As String, lineAlias As String) As String
        Dim hAlias As String = NormalizeAlias(headerAlias, "f")
        Dim lAlias As String = NormalizeAlias(lineAlias, "h")
        ' The TblFatora table is joined onto an existing line alias, and both FatoraID and
        ' DocumentType must match.
        Return "INNER JOIN TblFatora " & hAlias & " ON " & hAlias & ".FatoraID = " & lAlias & ".FatoraID AND " & hAlias & ".DocumentType = " & lAlias & ".DocumentType"
    End Function

    Public Shared Function BuildItemJoin(lineAlias As String, itemAlias As String) As String
        Dim lAlias As String = NormalizeAlias(lineAlias, "h")
        Dim iAlias As String = NormalizeAlias(itemAlias, "i")
        Return "INNER JOIN TblItem " & iAlias & " ON " & iAlias & ".ItemID = " & lAlias & ".ItemID"
    End Function

    Public Shared Function BuildSheetJoin(documentAlias As String, sheetAlias As String) As String
        Dim dAlias As String = NormalizeAlias(documentAlias, "f")
        Dim sAlias As String = NormalizeAlias(sheetAlias, "s")
        Return "INNER JOIN TblSheet " & sAlias & " ON " & dAlias & ".DocumentType = " & sAlias & ".SheetID"
    End Function

    ''' <summary>
    ''' Trims the alias and substitutes the fallback only when nothing remains; the result is
    ''' inserted into the SQL text as is.
    ''' </summary>
    Private Shared Function NormalizeAlias(value As String, fallbackAlias As String) As String
        Dim result As String = (If(value, "")).Trim()
        If result = ("") Then
            result = fallbackAlias
        End If
        Return result
    End Function
End Class
