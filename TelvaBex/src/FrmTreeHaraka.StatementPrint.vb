Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The custom print of the statement: runs off the UI thread (BtnPrint2), so the preview that
    ''' BarPrint shows is built through Invoke on the form's thread, and the print is written to the
    ''' user's history.
    ''' </summary>
    Private Sub PrintStatementReport()
        Invoke(Sub()
                   ShowStatementPreview()
                   SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ] للحساب: [ " & TreeName.Text.Trim & " ]  عند الساعة: " & Now & " ")
               End Sub)
    End Sub
End Class
