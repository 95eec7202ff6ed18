' Constructs the form's designer controls and, on explicit disposal, releases the components
' container before the base form's cleanup.
Partial Public Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    Dim DoEvent As Object = False

    Private Shared ReadOnly OrderWorkflowBookTypes As Integer() = {1, 2, 3, 4, 5, 13, 15, 16, 17, 18}
    Private _loadedNextNumber As Long = -1

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only on explicit disposal; calls from the finalizer skip the managed components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in both cases.
        MyBase.Dispose(disposing)
    End Sub

End Class
