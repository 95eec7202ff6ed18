Partial Public Class FrmFatora

    ''' <summary>
    ''' The invoice's marble groups with the sizes the grid holds now: one draft per live base line
    ''' (the material line of a group) of this invoice whose length, width and count are above zero,
    ''' the sizes the grid edits in place. The grid shows length and width in metres; the drafts carry
    ''' centimetres, e.g. 1.25 becomes 125. companyIndex is the company open when the save runs; with
    ''' none open there is no company the sizes could be posted to, so the save is refused.
    ''' </summary>
    Private Function BuildMarbleGeometryDrafts(ByVal companyIndex As String) As List(Of VelratoMarbleGroupDraft)
        If String.IsNullOrEmpty(companyIndex) Then
            Throw New InvalidOperationException("حوكمة الرخام: تغيّرت جلسة الشركة قبل اكتمال الحفظ.")
        End If
        Dim drafts As New List(Of VelratoMarbleGroupDraft)()
        Dim table As DataTable = TryCast(GridControl1.DataSource, DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains("MarbleGroupID") OrElse Not table.Columns.Contains("IDNumber") Then Return drafts
        Dim invoice As Long = CLng(OBJ.ToDec(FatoraID.Text))
        Dim sheet As Long = CLng(OBJ.ToDec(DocumentType_Sheet))
        For Each row As DataRow In table.Rows
            If row.RowState = DataRowState.Deleted OrElse row.IsNull("MarbleGroupID") OrElse MarbleGridNumber(row, "MarbleBaseLine") <> 1D Then Continue For
            If table.Columns.Contains("FatoraID") AndAlso Not row.IsNull("FatoraID") AndAlso CLng(MarbleGridNumber(row, "FatoraID")) <> invoice Then Continue For
            Dim groupID As Guid
            Dim value = row("MarbleGroupID")
            If TypeOf value Is Guid Then
                groupID = DirectCast(value, Guid)
            ElseIf Not Guid.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), groupID) Then
                Continue For
            End If
            Dim lengthM = MarbleGridNumber(row, "Altol"), widthM = MarbleGridNumber(row, "Alard"), count = MarbleGridNumber(row, "Aladad")
            If lengthM <= 0D OrElse widthM <= 0D OrElse count <= 0D Then Continue For
            Dim group As New VelratoMarbleGroupDraft With {.GroupID = groupID, .FatoraID = invoice, .SheetID = sheet,
                                                           .MaterialLineID = CLng(MarbleGridNumber(row, "IDNumber"))}
            drafts.Add(MarbleGeometryOf(group, lengthM * 100D, widthM * 100D, count))
        Next
        Return drafts
    End Function

End Class
