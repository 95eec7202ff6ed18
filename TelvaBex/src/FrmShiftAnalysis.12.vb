' Builds the data sets for one shift's analysis and opens the source document behind a grid row.
' The three query methods read SelectedShiftID (and CurrentShiftRow for times) and return
' DataTables: journal totals per account with an opening balance, stock movement totals per item,
' store and unit, and detail rows of document type 7. GetItemJardData widens its shift match with
' the user-and-time predicate that BuildUnlinkedItemJardShiftFilter returns. A double-click on a
' grid row goes through OpenShiftDocument, which finds the document id, checks the row flags and
' CheckDocumentSecurity, and then shows the matching editor form owned by this form.
Imports DevExpress.XtraEditors

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Groups the shift's journal lines by account and parent account, and splits the debit and
    ''' credit totals into operating and settlement parts using IsSettlement. OpeningBalance sums ma
    ''' minus da over every non-deleted, non-waiting entry saved before the shift opened, and
    ''' Melsavel adds the shift's net to it. For example, an opening of 100 with shift Ma 50 and Da
    ''' 20 gives NetValue 30 and Melsavel 130. Only accounts that have movement in the shift appear,
    ''' because MovementRows drives the join.
    ''' </summary>
    Private Function GetJournalGroupData() As DataTable
        ' The shift id is concatenated straight into the SQL text as a number.
        Dim WrkID As Object = OBJ.ToDec(SelectedShiftID)
        ' These defaults apply when the shift row has no open date or time: today at midnight, so
        ' the opening balance counts only entries dated before today.
        Dim shiftDateSql As String = Format(Now, "yyyy-MM-dd")
        Dim shiftTimeSql As String = "00:00:00"
        Dim statementTreeID As Decimal = 0D
        Try
            ' statementTreeID stays 0 when TreeDr is missing, lacks the column or fails to
            ' convert. The empty Catch keeps that default.
            If TreeDr IsNot Nothing AndAlso TreeDr.Table.Columns.Contains("TreeID_AjezFaied") Then statementTreeID = CDec(OBJ.ToDec(TreeDr("TreeID_AjezFaied")))
        Catch
        End Try
        Try
            ' If OpenDate parses but OpenTime throws, the parsed date is kept with the midnight
            ' default, because the Catch swallows the error after the date has already been
            ' assigned.
            If CurrentShiftRow IsNot Nothing AndAlso Not IsDBNull(CurrentShiftRow("OpenDate")) Then
                shiftDateSql = Format(CDate(CurrentShiftRow("OpenDate")), "yyyy-MM-dd")
            End If
            If CurrentShiftRow IsNot Nothing AndAlso Not IsDBNull(CurrentShiftRow("OpenTime")) Then
                ' OpenTime is read as text and parsed as a TimeSpan, then written as hh:mm:ss. The
                ' SQL compares it as a string with CONVERT(...,108) output, so both sides must use
                ' this zero-padded shape to order correctly.
                shiftTimeSql = TimeSpan.Parse(Convert.ToString(CurrentShiftRow("OpenTime"))).ToString("hh\:mm\:ss")
            End If
        Catch
        End Try
        ' A line counts as settlement when its sheet's DocumentType is 12. It also counts when the
        ' type is 11 and either the entry note matches one of the listed texts, or any live line
        ' of the same entry posts to statementTreeID or has a matching note. Lines recorded in
        ' TblUserShiftAccountClose as this shift's settlement for the same entry and account are
        ' left out of the movement. Opening rows compare the date first, and the save time only on
        ' the shift's own open date. o.OpeningBalance is in GROUP BY because OpeningRows yields
        ' one value per TreeID.
        Dim Qr = "
WITH MovementRows AS (
    SELECT n.QaidID,
           CONVERT(varchar(8), n.SaveTime, 108) AS SaveTime,
           q.TreeID,
           COALESCE(NULLIF(CONVERT(nvarchar(100), t.TreeNum), N''), N'') AS TreeNum,
           COALESCE(NULLIF(CONVERT(nvarchar(300), t.TreeName), N''), N'') AS TreeName,
           CAST(ISNULL(p.TreeID, 0) AS int) AS ParentTreeID,
           COALESCE(NULLIF(CONVERT(nvarchar(100), p.TreeNum), N''), N'') AS ParentTreeNum,
           COALESCE(NULLIF(CONVERT(nvarchar(300), p.TreeName), N''), N'') AS ParentTreeName,
           CAST(ISNULL(q.ma, 0) AS decimal(38,3)) AS Ma,
           CAST(ISNULL(q.da, 0) AS decimal(38,3)) AS Da,
           CASE
               WHEN ISNULL(s.DocumentType,0)=12 THEN 1
               WHEN ISNULL(s.DocumentType,0)=11 AND (
                    ISNULL(n.QaidNote,N'') LIKE N'%تسوية%'
                    OR ISNULL(n.QaidNote,N'') LIKE N'%تسويه%'
                    OR EXISTS (
                        SELECT 1 FROM TblQaid q2
                        WHERE q2.QaidID=n.QaidID
                          AND q2.Del<>1
                          AND (
                              q2.TreeID=" & CStr(statementTreeID) & "
                              OR ISNULL(q2.Note,N'') LIKE N'%تسوية%'
                              OR ISNULL(q2.Note,N'') LIKE N'%تسويه%'
                              OR ISNULL(q2.Note,N'') LIKE N'%عجز%'
                              OR ISNULL(q2.Note,N'') LIKE N'%زيادة%'
                              OR ISNULL(q2.Note,N'') LIKE N'%زياده%'
                          )
                    )
               ) THEN 1
               ELSE 0
           END AS IsSettlement
    FROM TblQaidNo n
    JOIN TblQaid q ON n.QaidID=q.QaidID
    LEFT JOIN TblSheet s ON n.DocumentType=s.SheetID
    LEFT JOIN TblTree t ON t.TreeID=q.TreeID
    LEFT JOIN TblTree p ON p.TreeID=t.TreeParentID
    WHERE n.Del<>1 AND q.Del<>1
      AND n.DocumentWait<>1 AND q.DocumentWait<>1
      AND ISNULL(n.ShiftID,0)=" & WrkID & "
      AND NOT EXISTS (
            SELECT 1
            FROM TblUserShiftAccountClose ac
            WHERE ac.ShiftID=" & WrkID & "
              AND ISNULL(ac.SettlementQaidID,0)=n.QaidID
              AND ISNULL(ac.SettlementTreeID,0)=q.TreeID
      )
), OpeningRows AS (
    SELECT y.TreeID,
           CAST(ISNULL(SUM(ISNULL(y.ma,0)-ISNULL(y.da,0)),0) AS decimal(38,3)) AS OpeningBalance
    FROM TblQaidNo z
    JOIN TblQaid y ON z.QaidID=y.QaidID
    WHERE z.Del<>1 AND y.Del<>1
      AND z.DocumentWait<>1 AND y.DocumentWait<>1
      AND (
          z.DocumentDate < '" & shiftDateSql & "'
          OR (z.DocumentDate = '" & shiftDateSql & "' AND CONVERT(varchar(8), z.SaveTime, 108) < '" & shiftTimeSql & "')
      )
    GROUP BY y.TreeID
)
SELECT r.ParentTreeID,
       r.ParentTreeNum,
       r.ParentTreeName,
       r.TreeID,
       r.TreeNum,
       r.TreeName,
       COUNT(DISTINCT r.QaidID) AS DocumentCount,
       MIN(r.SaveTime) AS FirstSaveTime,
       MAX(r.SaveTime) AS LastSaveTime,
       CAST(ISNULL(o.OpeningBalance,0) AS decimal(38,3)) AS OpeningBalance,
       CAST(SUM(CASE WHEN r.IsSettlement=0 THEN r.Ma ELSE 0 END) AS decimal(38,3)) AS OperatingDebit,
       CAST(SUM(CASE WHEN r.IsSettlement=0 THEN r.Da ELSE 0 END) AS decimal(38,3)) AS OperatingCredit,
       CAST(SUM(CASE WHEN r.IsSettlement=1 THEN r.Ma ELSE 0 END) AS decimal(38,3)) AS SettlementReceived,
       CAST(SUM(CASE WHEN r.IsSettlement=1 THEN r.Da ELSE 0 END) AS decimal(38,3)) AS SettlementDelivered,
       CAST(SUM(r.Ma) AS decimal(38,3)) AS Ma,
       CAST(SUM(r.Da) AS decimal(38,3)) AS Da,
       CAST(SUM(r.Ma-r.Da) AS decimal(38,3)) AS NetValue,
       CAST(ISNULL(o.OpeningBalance,0)+SUM(r.Ma-r.Da) AS decimal(38,3)) AS Melsavel
FROM MovementRows r
LEFT JOIN OpeningRows o ON o.TreeID=r.TreeID
GROUP BY r.ParentTreeID, r.ParentTreeNum, r.ParentTreeName, r.TreeID, r.TreeNum, r.TreeName, o.OpeningBalance
ORDER BY r.ParentTreeNum, r.ParentTreeName, r.TreeNum, r.TreeName"
        ' Returns the grouped rows exactly as the query orders them: by parent number and name,
        ' then account number and name.
        Return OBJ.GetDataTable(CStr(Qr))
    End Function

    ''' <summary>
    ''' Sums quantities per item, store and unit over the shift's documents, skipping deleted
    ''' headers, sheets with StopFatoraHaraka set and hidden rows. ValueIn adds Sum times CurrSarf
    ''' only on rows with a nonzero KmiaShra, and ValueOut does the same for KmiaPay, so a row with
    ''' both quantities counts on both sides. A null CurrSarf counts as 1. For example, KmiaShra 5,
    ''' Sum 200 and CurrSarf 1.5 add 300 to ValueIn. HAVING drops groups whose totals for both
    ''' quantities are zero.
    ''' </summary>
    Private Function GetStockGroupData() As DataTable
        Dim WrkID As Object = OBJ.ToDec(SelectedShiftID)
        ' Each quantity appears twice: a 3-decimal column for display and a __Number_ column with
        ' 6 decimals. GROUP BY repeats the ISNULL expressions from the select list so that those
        ' columns can stay unaggregated. The category path separator " / " is shown as " \ ".
        Dim Qr = "
SELECT a.ItemID,
       a.StoreID,
       a.UnitID,
       ISNULL(lt.LegacyGroupName,N'') AS ItemGroup,
       ISNULL(lt.LegacyClassificationName,N'') AS ItemAltasnef,
       c.ItemCode,
       REPLACE(ISNULL(cp.FullPath,N''),N' / ',N' \ ') AS ItemCategory,
       ISNULL(c.ItemName, a.ItemName) AS ItemName,
       ISNULL(u.UnitName,N'') AS UnitName,
       ISNULL(st.StoreName,N'') AS StoreName,
       CAST(SUM(ISNULL(a.KmiaShra,0)) AS decimal(38,3)) AS KmiaShra,
       CAST(SUM(ISNULL(a.KmiaShra,0)) AS decimal(38,6)) AS __Number_KmiaShra,
       CAST(SUM(ISNULL(a.KmiaPay,0)) AS decimal(38,3)) AS KmiaPay,
       CAST(SUM(ISNULL(a.KmiaPay,0)) AS decimal(38,6)) AS __Number_KmiaPay,
       CAST(SUM(ISNULL(a.KmiaShra,0)-ISNULL(a.KmiaPay,0)) AS decimal(38,3)) AS KmiaDiff,
       CAST(SUM(ISNULL(a.KmiaShra,0)-ISNULL(a.KmiaPay,0)) AS decimal(38,6)) AS __Number_KmiaDiff,
       CAST(SUM(CASE WHEN ISNULL(a.KmiaShra,0)<>0 THEN ISNULL(a.Sum,0)*ISNULL(a.CurrSarf,1) ELSE 0 END) AS decimal(38,3)) AS ValueIn,
       CAST(SUM(CASE WHEN ISNULL(a.KmiaPay,0)<>0 THEN ISNULL(a.Sum,0)*ISNULL(a.CurrSarf,1) ELSE 0 END) AS decimal(38,3)) AS ValueOut,
       CAST(SUM(CASE WHEN ISNULL(a.KmiaShra,0)<>0 THEN ISNULL(a.Sum,0)*ISNULL(a.CurrSarf,1) ELSE 0 END)
            - SUM(CASE WHEN ISNULL(a.KmiaPay,0)<>0 THEN ISNULL(a.Sum,0)*ISNULL(a.CurrSarf,1) ELSE 0 END) AS decimal(38,3)) AS ValueDiff,
       b.ShiftID
FROM TblFatoraHaraka a
JOIN TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType
 LEFT JOIN TblItem c ON a.ItemID=c.ItemID
 LEFT JOIN ViewItemCategoryPath cp ON cp.CategoryID=c.ItemCategoryID
 LEFT JOIN TblItemLegacyTaxonomy lt ON lt.ItemID=c.ItemID
LEFT JOIN TblUnity u ON a.UnitID=u.UnitID
LEFT JOIN TblStore st ON a.StoreID=st.StoreID
LEFT JOIN TblSheet s ON b.DocumentType=s.SheetID
WHERE b.Del<>1
  AND ISNULL(b.ShiftID,0)=" & WrkID & "
  AND ISNULL(s.StopFatoraHaraka,0)<>1
  AND (a.HideRow IS NULL OR a.HideRow=0)
GROUP BY a.ItemID, a.StoreID, a.UnitID, ISNULL(lt.LegacyGroupName,N''), ISNULL(lt.LegacyClassificationName,N''), c.ItemCode, ISNULL(cp.FullPath,N''), ISNULL(c.ItemName, a.ItemName), ISNULL(u.UnitName,N''), ISNULL(st.StoreName,N''), b.ShiftID
HAVING SUM(ISNULL(a.KmiaShra,0))<>0 OR SUM(ISNULL(a.KmiaPay,0))<>0
ORDER BY ISNULL(cp.FullPath,N''), ISNULL(c.ItemName, a.ItemName), ISNULL(st.StoreName,N'')"
        Return OBJ.GetDataTable(CStr(Qr))
    End Function

    ''' <summary>
    ''' Returns one row per type-7 document line that belongs to the shift, or that has no shift and
    ''' passes the unlinked filter. The inner joins to TblItem, TblUnity and TblSheet drop lines
    ''' whose item, unit or sheet has no match. FormType_Number falls back to 7 and DocumentID
    ''' repeats FatoraID, so OpenShiftDocument can open these rows. The named numeric columns and
    ''' DocumentTypeName are passed to ReadDetailRows together with the value 60.
    ''' </summary>
    Private Function GetItemJardData() As DataTable
        Dim WrkID As Object = OBJ.ToDec(SelectedShiftID)
        ' When no window can be built, the filter is "1=0", so the ShiftID=0 branch matches
        ' nothing and only rows linked to the shift remain.
        Dim unlinkedShiftFilter As String = BuildUnlinkedItemJardShiftFilter()
        Return SilaClassifiedStatementRows.ReadDetailRows(CStr("
SELECT b.IDNumber AS GridIndex,
       b.IDNumber,
       a.DocumentDate,
       a.DocumentNo,
       b.ItemID AS ItemNo,
       ISNULL(c.ItemName, b.ItemName) AS ItemName,
       b.SlahiaDate,
       ISNULL(d.UnitName,N'') AS UnitName,
       ISNULL(st.StoreName,N'') AS StoreName,
       CAST(ISNULL(b.KmiaJard,0) AS decimal(38,3)) AS KmiaJard,
       CAST(ISNULL(b.KmiaJard,0) AS decimal(38,6)) AS __Number_KmiaJard,
       CAST(ISNULL(b.KmiaPay,0) AS decimal(38,3)) AS KmiaPay,
       CAST(ISNULL(b.KmiaPay,0) AS decimal(38,6)) AS __Number_KmiaPay,
       CAST(ISNULL(b.KmiaShra,0) AS decimal(38,3)) AS KmiaShra,
       CAST(ISNULL(b.KmiaShra,0) AS decimal(38,6)) AS __Number_KmiaShra,
       CAST(ISNULL(b.[Sum],0) AS decimal(38,3)) AS Sum,
       ISNULL(b.Note,N'') AS KmiaType,
       a.FatoraID,
       a.FatoraID AS DocumentID,
       ISNULL(a.QaidID,0) AS QaidID,
       ISNULL(s.DocumentType,7) AS FormType_Number,
       ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
       ISNULL(s.SheetName,N'') AS SheetName,
       CONVERT(varchar(8), a.SaveTime, 108) AS SaveTime,
       b.ItemID,
       b.UnitID,
       b.StoreID,
       ISNULL((SELECT UserName FROM TblUser WHERE UserNo=a.SaveUser),N'') AS UserName,
       ISNULL(a.Del,0) AS Del,
       ISNULL(a.DocumentWait,0) AS DocumentWait,
       a.DocumentType,
       a.ShiftID
FROM TblFatora a
JOIN TblFatoraHaraka b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType
JOIN TblItem c ON b.ItemID=c.ItemID
JOIN TblUnity d ON b.UnitID=d.UnitID
LEFT JOIN TblStore st ON b.StoreID=st.StoreID
JOIN TblSheet s ON a.DocumentType=s.SheetID
LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
WHERE ISNULL(a.Del,0)<>1
  AND ISNULL(a.DocumentWait,0)<>1
  AND (ISNULL(a.ShiftID,0)=" & WrkID & "
       OR (ISNULL(a.ShiftID,0)=0 AND " & unlinkedShiftFilter & "))
  AND ISNULL(s.DocumentType,0)=7
  AND (b.HideRow IS NULL OR b.HideRow=0)
ORDER BY a.DocumentDate, a.SaveTime, a.FatoraID, b.IDNumber"), New String() {"KmiaJard", "__Number_KmiaJard", "KmiaPay", "__Number_KmiaPay", "KmiaShra", "__Number_KmiaShra", "Sum"}, "DocumentTypeName", 60)
    End Function

    ''' <summary>
    ''' Returns a SQL predicate over alias a for documents saved without a shift. It returns "1=0"
    ''' when the shift id is 0, there is no row, UserNo or OpenDate is missing or null, UserNo is 0,
    ''' or anything throws. Otherwise it matches documents saved by the shift's user between the
    ''' open and close moments. For example, a shift opened on day D at 08:00 and not yet closed
    ''' gives the window from D 08:00:00 to today at the current time.
    ''' </summary>
    Private Function BuildUnlinkedItemJardShiftFilter() As String
        Try
            If OBJ.ToDec(SelectedShiftID) = 0 OrElse CurrentShiftRow Is Nothing Then Return "1=0"
            If Not CurrentShiftRow.Table.Columns.Contains("UserNo") OrElse Not CurrentShiftRow.Table.Columns.Contains("OpenDate") Then Return "1=0"
            If IsDBNull(CurrentShiftRow("OpenDate")) Then Return "1=0"

            Dim userNo As Object = OBJ.ToDec(CurrentShiftRow("UserNo"))
            If userNo = 0 Then Return "1=0"

            Dim openDate As Date = CDate(CurrentShiftRow("OpenDate"))
            ' These defaults treat a shift with no close values as still open: it ends now and
            ' starts at midnight of its open date.
            Dim closeDate As Date = Now.Date
            Dim openTime As String = "00:00:00"
            Dim closeTime As String = Format(Now, "HH:mm:ss")

            If CurrentShiftRow.Table.Columns.Contains("OpenTime") AndAlso Not IsDBNull(CurrentShiftRow("OpenTime")) Then
                openTime = FormatShiftTimeForSql(CurrentShiftRow("OpenTime"))
            End If
            If CurrentShiftRow.Table.Columns.Contains("CloseDate") AndAlso Not IsDBNull(CurrentShiftRow("CloseDate")) Then
                closeDate = CDate(CurrentShiftRow("CloseDate"))
            End If
            If CurrentShiftRow.Table.Columns.Contains("CloseTime") AndAlso Not IsDBNull(CurrentShiftRow("CloseTime")) Then
                closeTime = FormatShiftTimeForSql(CurrentShiftRow("CloseTime"))
            End If

            ' Both ends use yyyy-MM-dd plus a time so that SQL Server reads them as datetime
            ' literals. BETWEEN includes both ends.
            Dim startDateTime As String = Format(openDate, "yyyy-MM-dd") & " " & openTime
            Dim endDateTime As String = Format(closeDate, "yyyy-MM-dd") & " " & closeTime
            ' The row moment comes from SaveDate, or DocumentDate when SaveDate is null, joined
            ' with SaveTime, or midnight when SaveTime is null.
            Dim rowDateTimeExpr As String = "CONVERT(datetime, CONVERT(varchar(10), ISNULL(a.SaveDate,a.DocumentDate), 120) + ' ' + CONVERT(varchar(8), ISNULL(a.SaveTime,'00:00:00'), 108)) BETWEEN '" & startDateTime & "' AND '" & endDateTime & "'"

            Return CStr("ISNULL(a.SaveUser,0)=" & userNo & " AND " & rowDateTimeExpr)
        Catch
            Return "1=0"
        End Try
    End Function

    ''' <summary>
    ''' Ignores senders that are not GridViews, negative row handles and group rows, so only a
    ''' focused data row opens a document.
    ''' </summary>
    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs)
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        If view Is Nothing Then Return
        If view.FocusedRowHandle < 0 Then Return
        If view.IsGroupRow(view.FocusedRowHandle) Then Return
        OpenShiftDocument(view, view.FocusedRowHandle)
    End Sub

    ''' <summary>
    ''' Looks for the document id in a fixed order: DocumentID first, then FatoraID for fatora types
    ''' or types 7 and 24, then EsalID for esal types, then QaidID for type 11. It returns without a
    ''' message when the form type, sheet or id ends up 0.
    ''' </summary>
    Private Sub OpenShiftDocument(view As DevExpress.XtraGrid.Views.Grid.GridView, rowHandle As Integer)
        Try
            Dim formTypeNumber As Long = CLng(GetCellDecimal(view, rowHandle, "FormType_Number"))
            Dim documentTypeSheet As Long = CLng(GetCellDecimal(view, rowHandle, "DocumentType"))
            Dim documentId As Long = CLng(GetCellDecimal(view, rowHandle, "DocumentID"))
            If documentId = 0 AndAlso IsFatoraFormType(formTypeNumber) Then
                documentId = CLng(GetCellDecimal(view, rowHandle, "FatoraID"))
            End If
            If documentId = 0 Then
                If formTypeNumber = 7 OrElse formTypeNumber = 24 Then
                    documentId = CLng(GetCellDecimal(view, rowHandle, "FatoraID"))
                End If
            End If
            If documentId = 0 AndAlso IsEsalFormType(formTypeNumber) Then
                documentId = CLng(GetCellDecimal(view, rowHandle, "EsalID"))
            End If
            If documentId = 0 AndAlso formTypeNumber = 11 Then
                documentId = CLng(GetCellDecimal(view, rowHandle, "QaidID"))
            End If
            If formTypeNumber = 0 OrElse documentTypeSheet = 0 OrElse documentId = 0 Then Return
            ' Rows flagged as deleted or waiting get an information message and are not opened.
            If GetCellDecimal(view, rowHandle, "Del") = 1D OrElse GetCellDecimal(view, rowHandle, "DocumentWait") = 1D Then
                XtraMessageBox.Show("هذه الحركة للعرض والمراجعة فقط ولا يتم فتحها من تقرير الوردية.", "تحليل وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            ' The security check runs before any form is created, so a denied user gets no window.
            If Not CheckDocumentSecurity(formTypeNumber, documentTypeSheet) Then Return
            ' Each branch passes the sheet type and id to its editor and shows it modelessly with
            ' this form as owner. Types 7 and 24 also set FormType_Number. A form type that
            ' matches no branch does nothing.
            If IsFatoraFormType(formTypeNumber) Then
                Dim frm As New FrmFatora()
                frm.DocumentType_Sheet = documentTypeSheet
                frm.SelectedFatoraID = documentId
                frm.MinimizeBox = False
                frm.Show(Me)
            ElseIf formTypeNumber = 8 OrElse formTypeNumber = 9 OrElse formTypeNumber = 12 Then
                Dim frm As New FrmEsal()
                frm.DocumentType_Sheet = documentTypeSheet
                frm.SelectedEsalID = documentId
                frm.MinimizeBox = False
                frm.Show(Me)
            ElseIf formTypeNumber = 19 OrElse formTypeNumber = 20 Then
                Dim frm As New FrmCurrencyEsal()
                frm.DocumentType_Sheet = documentTypeSheet
                frm.SelectedEsalID = documentId
                frm.MinimizeBox = False
                frm.Show(Me)
            ElseIf formTypeNumber = 11 Then
                Dim frm As New FrmQaidMaly()
                frm.DocumentType_Sheet = documentTypeSheet
                frm.SelectedQaidMalyID = documentId
                frm.MinimizeBox = False
                frm.Show(Me)
            ElseIf formTypeNumber = 7 Then
                Dim frm As New FrmItemJard()
                frm.FormType_Number = 7
                frm.DocumentType_Sheet = documentTypeSheet
                frm.SelectedFatoraID = documentId
                frm.MinimizeBox = False
                frm.Show(Me)
            ElseIf formTypeNumber = 24 Then
                Dim frm As New FrmItemJardMemo()
                frm.FormType_Number = 24
                frm.DocumentType_Sheet = documentTypeSheet
                frm.SelectedFatoraID = documentId
                frm.MinimizeBox = False
                frm.Show(Me)
            ElseIf formTypeNumber = 21 Then
                Dim frm As New FrmEsalHajez()
                frm.DocumentType_Sheet = documentTypeSheet
                frm.SelectedEsalID = documentId
                frm.MinimizeBox = False
                frm.Show(Me)
            End If
        Catch ex As Exception
            ' Any failure while reading cells or opening a form is reported through the shared
            ' error dialog with this method's name as context.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmShiftAnalysis.OpenShiftDocument", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' These form types open in FrmFatora, and for them FatoraID is the first fallback when
    ''' DocumentID is 0.
    ''' </summary>
    Private Function IsFatoraFormType(formTypeNumber As Long) As Boolean
        Select Case formTypeNumber
            Case 1, 2, 3, 4, 5, 6, 10, 13, 14, 15, 16, 17, 18
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Used only to choose EsalID as the id fallback. Types 19 and 20 then open FrmCurrencyEsal and
    ''' 21 opens FrmEsalHajez, while 8, 9 and 12 open FrmEsal.
    ''' </summary>
    Private Function IsEsalFormType(formTypeNumber As Long) As Boolean
        Return formTypeNumber = 8 OrElse formTypeNumber = 9 OrElse formTypeNumber = 12 OrElse formTypeNumber = 19 OrElse formTypeNumber = 20 OrElse formTypeNumber = 21
    End Function

End Class
