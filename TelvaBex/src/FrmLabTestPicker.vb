' A modal dialog for choosing one item from a table of tests. Prepare binds the rows, sorted by
' ItemName, to the grid and focuses the first row. The button, a double-click on a row and Enter
' all go through PickClicked. PickClicked stores the focused row's ItemID, sets DialogResult to OK
' and closes the form. Escape closes it with Cancel, so SelectedItemID keeps its default of 0
' unless a pick succeeded.
Imports System.Globalization

''' <summary>
''' يعرض اختيار تحليل واحد داخل طلب فيه أكثر من تحليل، ثم يقود القائمة إلى شاشة التحليل الصحيحة.
''' </summary>
Public Class FrmLabTestPicker

    Private chosenItemId As Long
    ''' <summary>
    ''' True only while Prepare is assigning the grid's data source.
    ''' </summary>
    Private loading As Boolean

    ''' <summary>يعبّئ شبكة الاختيار من صفوف تفاصيل الطلب ويهيئ التركيز على أول خيار.</summary>
    Public Sub Prepare(ByVal tests As DataTable)
        If tests Is Nothing Then Throw New ArgumentException("لا توجد تحاليل لهذا الطلب.")

        ' DefaultView belongs to the table, so this sort also changes the order other users of
        ' tests.DefaultView see.
        Dim sortedView = tests.DefaultView
        sortedView.Sort = "ItemName"

        loading = True
        Try
            Me.Grid.DataSource = sortedView
        Finally
            loading = False
        End Try

        ' With no rows nothing is focused, so a later pick shows the warning instead of closing.
        If Me.View.DataRowCount > 0 Then Me.View.FocusedRowHandle = 0
        SilaLabChrome.SetGuidance(Me.StatusLabel,
                                  If(Me.View.DataRowCount = 1,
                                     "طلب فيه تحليل واحد؛ اضغط Enter أو «اختيار».",
                                     "حدد التحليل ثم Enter أو نقرتين."),
                                  LabGuidanceKind.Normal)
    End Sub

    ''' <summary>التحليل المختار بعد إغلاق الحوار بنجاح.</summary>
    Public ReadOnly Property SelectedItemID() As Long
        Get
            Return chosenItemId
        End Get
    End Property

    Private Sub PickClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPick.Click
        Dim row = Me.View.GetFocusedDataRow()
        If row Is Nothing Then
            SilaLabChrome.SetGuidance(Me.StatusLabel, "لا يوجد تحليل لاختياره في هذا الطلب.", LabGuidanceKind.Warning)
            Return
        End If

        ' A missing ItemID column or a DBNull value throws here, before DialogResult is set.
        chosenItemId = Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub GridDoubleClicked(ByVal sender As Object, ByVal e As EventArgs) Handles View.DoubleClick
        ' MousePosition is in screen coordinates, so it is mapped to grid coordinates first. That
        ' way double-clicks on headers or empty space are ignored.
        Dim hit = Me.View.CalcHitInfo(Me.Grid.PointToClient(System.Windows.Forms.Control.MousePosition))
        If Not hit.InRow Then Return
        If Me.View.GetFocusedDataRow() Is Nothing Then Return
        PickClicked(sender, e)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape cancels wherever focus is.
        If keyData = System.Windows.Forms.Keys.Escape Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
            Return True
        ElseIf keyData = System.Windows.Forms.Keys.Enter AndAlso Me.Grid.ContainsFocus AndAlso Not TypeOf Me.ActiveControl Is DevExpress.XtraEditors.BaseEdit Then
            If Me.View.GetFocusedDataRow() IsNot Nothing Then
                PickClicked(Me, EventArgs.Empty)
                Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
