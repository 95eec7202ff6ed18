Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>نافذة صغيرة لاختيار حساب من قائمة اقتراحات بطاقةٍ في الاستاذ المساعد.</summary>
Public Class FrmPartyControlPick
    Inherits XtraForm
    Public Enum PickKind
        ''' <summary>اختيار حساب إجمالي (لإنشاء حساب تحليلي تحته).</summary>
        Control
        ''' <summary>اختيار حساب تحليلي (لتغيير الحساب المربوط للبطاقة).</summary>
        Link
        ''' <summary>اختيار بين حساب تحليلي موجود أو حساب إجمالي جديد.</summary>
        Mixed
    End Enum

    ' شكل الصف المعروض في الجدول — اسم الخصائص هو اسم العمود في الشبكة.
    Public NotInheritable Class PickItem
        ''' <summary>
        ''' ChosenKey 0 is read as no choice, so a row with Key 0 would look like a cancel.
        ''' </summary>
        Public Property Key As Long
        Public Property IsControl As Boolean
        Public Property Caption As String = ""
        Public Property TypeCaption As String = ""
        Public Property Detail As String = ""
    End Class

    Public Property Kind As PickKind = PickKind.Control
    Public Property PartyName As String = ""
    ''' <summary>
    ''' Bound to the grid only at Load, so fill it before showing the dialog.
    ''' </summary>
    Public ReadOnly Property Items As List(Of PickItem) = New List(Of PickItem)()

    ''' <summary>مفتاح الحساب المختار (يُقرأ بعد النافذة، ‎0= لم يُختر شيء).</summary>
    Public Property ChosenKey As Long
    Public Property ChosenIsControl As Boolean
    Public Property ChosenCaption As String = ""

    Private Sub PickerLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Reset on each load, so a dialog closed by Escape or the title bar returns key 0, False
        ' and an empty caption.
        ChosenKey = 0
        ChosenIsControl = False
        ChosenCaption = ""
        Dim nameText As String = If(PartyName.Trim.Length > 0, "«" & PartyName.Trim & "»", "هذه البطاقة")
        If Kind = PickKind.Mixed Then
            HeaderLabel.Text = "اختيار حساب البطاقة أو حساب إجمالي جديد"
            DescriptionLabel.Text = "اختر حسابًا موجودًا للبطاقة " & nameText &
                " أو «جديد تحت» حساب إجمالي آخر."
            ' Looked up by field name, so this must match the column added in the designer.
            View.Columns("Caption").Caption = "الحساب"
            StatusLabel.Text = "اختيار حساب إجمالي يجهّز حسابًا تحليليًا لهذه البطاقة."
        ElseIf Kind = PickKind.Link Then
            HeaderLabel.Text = "اختيار الحساب التحليلي"
            DescriptionLabel.Text = "للبطاقة " & nameText & " أكثر من حساب مناسب؛ اختر الذي يُرحَّل إليه السند."
            View.Columns("Caption").Caption = "الحساب التحليلي"
            StatusLabel.Text = "لا يتغير الحساب الافتراضي للبطاقة باختيارك هنا."
        Else
            HeaderLabel.Text = "اختيار الحساب الإجمالي"
            DescriptionLabel.Text = "البطاقة " & nameText & " بلا حساب تحليلي مناسب؛ اختر الحساب الإجمالي الذي يُنشأ تحته حسابها."
            View.Columns("Caption").Caption = "الحساب الإجمالي"
            StatusLabel.Text = "اختر الحساب الإجمالي المطلوب ثم اضغط «اختيار»."
        End If
        Grid.DataSource = Items
        ' With an empty list no row gets focus, and picking only shows the status hint.
        View.FocusedRowHandle = 0
        Grid.Select()
    End Sub

    Private Sub PickClicked(sender As Object, e As EventArgs) Handles BtnPick.Click
        Dim item As PickItem = TryCast(View.GetFocusedRow, PickItem)
        If item Is Nothing Then
            StatusLabel.Text = "اختر صفًا من الجدول."
            Return
        End If
        ChosenKey = item.Key
        ' In Control mode every row counts as a summary account, whatever its flag; the other
        ' modes take each row's own IsControl.
        ChosenIsControl = (Kind = PickKind.Control) OrElse item.IsControl
        ChosenCaption = item.Caption
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ' نقر مزدوج على صفّ الشبكة يعمل كما لو ضُغط زر «اختيار».
    Private Sub GridDoubleClicked(sender As Object, e As EventArgs) Handles Grid.DoubleClick
        If View.GetFocusedRow IsNot Nothing Then PickClicked(sender, e)
    End Sub

    ' Escape يغلق النافذة دون اختيار، وEnter داخل الشبكة يختار الصف المحدد.
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Return True
        End If
        ' Outside the grid, Enter gets normal handling, such as pressing the focused button.
        If keyData = Keys.Enter AndAlso Grid.ContainsFocus Then
            PickClicked(Me, EventArgs.Empty)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
