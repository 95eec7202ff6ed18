Imports System.ComponentModel
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Invoice grid view whose RowCount reports the number of data rows.
''' </summary>
Public Class VelratoInvoiceGridView
    Inherits GridView

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(grid As GridControl)
        MyBase.New(grid)
    End Sub

    ''' <summary>
    ''' Declared without Overrides, so this hides the inherited RowCount. A GridView-typed reference
    ''' still gets the base value.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property RowCount As Integer
        Get
            Return Me.DataRowCount
        End Get
    End Property
End Class
