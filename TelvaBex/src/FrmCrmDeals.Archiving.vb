''' <summary>Value reading the deal board's pieces call on snapshot rows.</summary>
Partial Public Class FrmCrmDeals

    ''' <summary>A key read from a data row: Nothing and DBNull read as 0.</summary>
    Private Shared Function AsLong(ByVal value As Object) As Long
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Return Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Asks before archiving one record, then archives it at the version read now and reloads.
    ''' A stage and the other lookup kinds are stored as Lookup records.
    ''' </summary>
    Private Sub ConfirmAndArchive(caption As String, kind As String, id As Long, reload As Action)
        If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "أرشفة " & caption & "؟", "أرشفة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Dim recordKind = If({"Party", "Contact", "Deal", "Activity", "Case", "Lookup", "Field"}.Contains(kind), kind, "Lookup")
        Try
            Dim current = service.Read(recordKind, id)
            service.Save(recordKind, id, DirectCast(current("RowVersion"), Byte()), New Dictionary(Of String, Object) From {{"Archived", True}})
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, ex.Message, "أرشفة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        reload()
    End Sub

End Class
