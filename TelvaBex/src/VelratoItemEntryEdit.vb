Imports System.ComponentModel
Imports DevExpress.XtraEditors

''' <summary>
''' Button editor whose Text reports the edit value while the editor is not active.
''' </summary>
Public Class VelratoItemEntryEdit
    Inherits ButtonEdit

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Overrides Property Text As String
        Get
            ' While not editing, Text comes from EditValue in the current culture, so a value set
            ' in code reads back before the display text refreshes. A null EditValue reads as "".
            Return If(Me.IsEditorActive, MyBase.Text, Convert.ToString(Me.EditValue, System.Globalization.CultureInfo.CurrentCulture))
        End Get
        Set
            MyBase.Text = Value
        End Set
    End Property

    Public Sub RefreshDisplayTextNow()
        ' Does nothing while disposing or before a handle exists.
        If Me.IsDisposed OrElse Me.Disposing OrElse Not Me.IsHandleCreated Then Return
        Me.UpdateDisplayText()
        Me.Invalidate()
    End Sub
End Class
