' Fills a shift-closing report. PrepareReport sets the title and builds the header from the shift
' number and user. It adds optional lines for the treasury, the bank and the shift count. It also
' writes a signature-block footer stamped with the preparation time. At print time, each detail
' row's RowKind column picks the fonts and how the width is split between the value and caption
' cells.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.XtraReports.UI

Public Class RptShiftThermalClose

    Public Sub PrepareReport(titleText As String,
                             shiftNo As String,
                             userName As String,
                             khazenaName As String,
                             cardName As String,
                             shiftCount As Integer)
        XrTitle.Text = titleText

        Dim headerLines As New List(Of String) From {
            "وردية رقم: " & shiftNo,
            "المستخدم: " & userName
        }
        ' Blank or whitespace-only names leave their line out; a Nothing argument would throw on
        ' Trim.
        If khazenaName.Trim <> "" Then headerLines.Add("الخزينة: " & khazenaName)
        If cardName.Trim <> "" Then headerLines.Add("المصرف: " & cardName)
        ' Only combined shifts get this line: a count of 3 adds it, while 1 does not.
        If shiftCount > 1 Then headerLines.Add("عدد الورديات: " & shiftCount)

        XrInfo.Text = String.Join(Environment.NewLine, headerLines)

        XrFooter.Text =
            "توقيع موظف الوردية: __________________" & Environment.NewLine &
            "توقيع المراجع: ______________________" & Environment.NewLine &
            "توقيع الإدارة: ______________________" & Environment.NewLine &
            Environment.NewLine &
            "طبع في: " & Format(Now, "yyyy/MM/dd HH:mm")
    End Sub

    Private Sub Detail_BeforePrint(sender As Object, e As CancelEventArgs) Handles Detail.BeforePrint
        ' Convert.ToString turns a DBNull or missing value into an empty string, which falls
        ' through to the default styling.
        Dim rowKind As String = Convert.ToString(GetCurrentColumnValue("RowKind"))

        ' The weights are reset on every row because some branches below change them and the same
        ' cells render each row; both layouts total 273.
        XrValue.Weight = 118
        XrCaption.Weight = 155

        If rowKind = "SectionHeader" Then
            XrValue.Font = New Font("Tahoma", 8.0!, FontStyle.Bold)
            XrCaption.Font = New Font("Tahoma", 8.0!, FontStyle.Bold)
            ' Shrinks the value cell to a sliver so the caption spans the full row, and blanks its
            ' text so nothing shows there.
            XrValue.Weight = 0.01
            XrCaption.Weight = 272.99
            XrValue.Text = ""
        ElseIf rowKind = "Header" Then
            XrValue.Font = New Font("Tahoma", 7.0!, FontStyle.Regular)
            XrCaption.Font = New Font("Tahoma", 7.8!, FontStyle.Bold)
        ElseIf rowKind = "InvoiceDetail" Then
            XrValue.Font = New Font("Tahoma", 6.8!, FontStyle.Regular)
            XrCaption.Font = New Font("Tahoma", 6.8!, FontStyle.Regular)
        ElseIf rowKind = "Separator" Then
            XrValue.Font = New Font("Tahoma", 6.2!, FontStyle.Regular)
            XrCaption.Font = New Font("Tahoma", 6.2!, FontStyle.Regular)
            XrValue.Weight = 0.01
            XrCaption.Weight = 272.99
            XrValue.Text = ""
        Else
            XrValue.Font = New Font("Tahoma", 7.5!, FontStyle.Regular)
            XrCaption.Font = New Font("Tahoma", 7.5!, FontStyle.Bold)
        End If
    End Sub

End Class
