' Decides whether pressing Esc may close a form by walking its whole control tree for an editor
' that is still in use. The form stays open when any grid view is editing or has an active editor,
' when any popup editor is open, or when any tree list has an active editor.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTreeList

''' <summary>
''' يقرّر هل يغلق مفتاح Esc النافذة: لا تُغلق ما دام فيها محرّر مفتوح
''' (خلية شبكة قيد التحرير، قائمة منسدلة مفتوحة، أو محرّر شجرة).
''' </summary>
Public NotInheritable Class VelratoEscClose

    ''' <summary>
    ''' A null form, or any exception during the walk, keeps the form open.
    ''' </summary>
    Public Shared Function ShouldClose(form As Form) As Boolean
        If form Is Nothing Then Return False
        Try
            Return Not HasOpenEditor(form)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A recursive depth-first walk that stops at the first open editor it finds.
    ''' </summary>
    Private Shared Function HasOpenEditor(parent As Control) As Boolean
        For Each c As Control In parent.Controls
            Dim grid = TryCast(c, GridControl)
            If grid IsNot Nothing Then
                ' Every view in the grid is checked, not only the main view.
                For Each v As BaseView In grid.ViewCollection
                    Dim view = TryCast(v, ColumnView)
                    If view IsNot Nothing Then
                        If view.IsEditing OrElse view.ActiveEditor IsNot Nothing Then Return True
                    End If
                Next
            End If
            Dim popup = TryCast(c, PopupBaseEdit)
            If popup IsNot Nothing AndAlso popup.IsPopupOpen Then Return True
            Dim tree = TryCast(c, TreeList)
            If tree IsNot Nothing AndAlso tree.ActiveEditor IsNot Nothing Then Return True
            If c.HasChildren AndAlso HasOpenEditor(c) Then Return True
        Next
        Return False
    End Function

End Class
