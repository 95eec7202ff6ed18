' Posts fixed-asset depreciation for the last completed calendar month, at most once per session
' by default. It first checks branch mode, the session flag and schema readiness. It then works
' out the previous month and skips if that month is already posted, has no eligible lines, or more
' than one journal sheet exists. Otherwise it posts and reads back the run total. The module-level
' flag is the only state shared between calls.
Option Strict On
Option Explicit On

Public Module FendaTraedAssetAutoDepreciationService

    ''' <summary>
    ''' Set only after the branch and schema checks pass, so a branch database or an unready schema
    ''' does not use up the session's one check.
    ''' </summary>
    Private _checkedThisSession As Boolean = False

    Public Function PostLastCompletedMonthIfDue(Optional runOncePerSession As Boolean = True) _
        As FendaTraedAssetAutoDepreciationResult

        Dim r As New FendaTraedAssetAutoDepreciationResult With {.Success = False, .Skipped = True}
        If (SilaBranchMode.IsBranchDatabase) Then
            r.Message = "إهلاك الأصول يُرحَّل في الشركة."
            Return r
        End If
        If (runOncePerSession AndAlso _checkedThisSession) Then
            r.Message = "تم فحص الإهلاك التلقائي في هذه الجلسة."
            Return r
        End If
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(False) Then
            r.Message = "لم يتم تجهيز جداول الأصول الثابتة."
            Return r
        End If
        ' The flag is set before posting, so a failed post is not retried in the same session
        ' while runOncePerSession is True.
        _checkedThisSession = True

        Dim d As DateTime = DateTime.Today
        ' Day 1 of the current month minus one day is the previous month's last day. In January
        ' this gives 31 December, so YearNo rolls back a year too.
        Dim monthEnd As DateTime = (New DateTime(d.Year, d.Month, 1)).AddDays(-1R)
        r.YearNo = monthEnd.Year
        r.MonthNo = monthEnd.Month

        If FendaTraedAssetService.HasPostedDepreciation(r.YearNo, r.MonthNo) Then
            r.Success = True
            r.Skipped = True
            r.Message = "إهلاك آخر شهر مكتمل مرحل مسبقاً."
            Return r
        End If

        Dim preview As List(Of FendaTraedAssetDepreciationLine) = FendaTraedAssetService.PreviewDepreciation(r.YearNo, r.MonthNo, False)
        If preview Is Nothing OrElse preview.Count = 0 Then
            r.Success = True
            r.Skipped = True
            r.Message = "لا توجد أصول مؤهلة للإهلاك التلقائي في آخر شهر مكتمل."
            Return r
        End If

        Dim qeodDate As String =
            "ترحيل تلقائي لإهلاك الأصول عن شهر " & CStr(r.MonthNo) & "/" & CStr(r.YearNo)
        Dim q As DataTable = FendaTraedAssetPostingService.QaidSheetsTable()
        ' Nothing, zero or one sheet row proceeds. With two or more rows the run is reported as a
        ' successful skip, leaving the choice of sheet to a manual post.
        If q IsNot Nothing AndAlso q.Rows.Count > 1 Then
            r.Success = True
            r.Skipped = True
            r.Message =
                "يوجد أكثر من دفتر قيود، وتم إيقاف الإهلاك التلقائي حتى يتم الترحيل يدوياً واختيار الدفتر."
            Return r
        End If
        Dim res As FendaTraedAssetPostResult = FendaTraedAssetPostingService.PostDepreciation(
            r.YearNo, r.MonthNo,
            qeodDate, Nothing, "Automatic", False, 0&, False)

        r.Success = res.Success
        r.Skipped = False
        r.ErrorMessage = res.ErrorMessage
        r.QaidID = res.QaidID
        ' The total is read from the newest run row linked to the returned QaidID. When QaidID is
        ' 0, TotalDepreciation keeps its default.
        If res.QaidID <> 0 Then
            Dim sql As String = "SELECT TOP(1) TotalDepreciation FROM TblFixedAssetDepRun " &
                                "WHERE QaidID=" & CStr(res.QaidID) & " ORDER BY DepRunID DESC"
            r.TotalDepreciation = FendaTraedAssetService.ToDecimalSafe(
                TelvaBexModule.OBJ.GetValue(sql, "TotalDepreciation"))
        End If

        If res.Success Then
            r.Message = "تم ترحيل الإهلاك التلقائي بقيد رقم " & CStr(res.QaidID)
        Else
            r.Message = res.ErrorMessage
        End If
        Return r
    End Function

End Module
