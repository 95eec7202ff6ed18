Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

''' <summary>
''' مفاتيح نوافذ المستندات: ضغطة مفتاح تنقر الزر المربوط بها، واعتراض مركزي لطباعة المستندات.
''' </summary>
Public NotInheritable Class VelratoDocumentKeys

    ''' <summary>
    ''' الاعتراض المركزي لطباعة المستندات. دالة على نافذة المستند: تُرجع True إن عالجت
    ''' الطباعة بنفسها فيُعترض الأمر، وإلا فيمرّ كما هو.
    ''' </summary>
    Public Shared Property PrintInterceptor As Func(Of Form, Boolean)

    ''' <summary>يستدعي المعترض المركزي (إن وُجد) لنافذة المستند. False عند غياب المعترض.</summary>
    Friend Shared Function InterceptPrint(owner As Form) As Boolean
        ' The property is read once, so a change between the null check and the call cannot
        ' leave a null delegate to invoke.
        Dim h = PrintInterceptor
        Return h IsNot Nothing AndAlso h(owner)
    End Function

    Private Sub New()
    End Sub

    ''' <summary>
    ''' ينقر الزر المربوط بالضغطة (صامت إن غاب/مخفي/معطّل/مُعالج أو مع مفاتيح تعديل).
    ''' </summary>
    Public Shared Function Press(e As KeyEventArgs, buttons As IDictionary(Of Keys, SimpleButton)) As Boolean
        ' Keys with Ctrl, Alt or Shift, and keys already handled, pass through to other
        ' handlers.
        If e Is Nothing OrElse buttons Is Nothing OrElse e.Handled OrElse e.Modifiers <> Keys.None Then Return False
        Dim b As SimpleButton = Nothing
        If Not buttons.TryGetValue(e.KeyCode, b) OrElse b Is Nothing OrElse b.IsDisposed Then Return False
        If Not b.Visible OrElse Not b.Enabled Then Return False
        ' The key is marked handled and its KeyPress is suppressed before clicking, so the
        ' focused control does not also receive it as a typed character.
        e.Handled = True
        e.SuppressKeyPress = True
        b.PerformClick()
        Return True
    End Function

End Class
