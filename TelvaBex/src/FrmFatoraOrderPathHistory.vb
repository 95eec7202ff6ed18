' Shows an order's status-change history in a grid: each history entry becomes one row of a
' DataTable with a running sequence number, the previous and new status captions, the user's name,
' and separate date and time strings, and the table replaces the grid's data source.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmFatoraOrderPathHistory
    Inherits XtraForm

    ''' شاشة تعرض أرشيف الحالات القديمة لطلب المختبر مع مستخدم التغيير وتاريخه.
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(history As IEnumerable(Of VelratoFatoraOrderPathHistoryEntry))
        ' Chaining to the parameterless constructor runs InitializeComponent first, so
        ' GridControl1 exists before BindHistory binds to it.
        Me.New()
        BindHistory(history)
    End Sub

    ''' يعرض مسار الطلب داخل شبكة.
    Public Sub BindHistory(history As IEnumerable(Of VelratoFatoraOrderPathHistoryEntry))
        Dim dt As New DataTable()
        dt.Columns.Add("Sequence", GetType(Integer))
        dt.Columns.Add("PreviousStatusCaption", GetType(String))
        dt.Columns.Add("NewStatusCaption", GetType(String))
        dt.Columns.Add("ChangedByUserName", GetType(String))
        dt.Columns.Add("ChangedDate", GetType(String))
        dt.Columns.Add("ChangedTime", GetType(String))

        ' A null history still binds an empty table, which clears any earlier rows.
        If history IsNot Nothing Then
            Dim seq As Integer = 0
            For Each entry As VelratoFatoraOrderPathHistoryEntry In history
                seq += 1
                ' Entries with no previous status show this fixed caption instead of a looked-up
                ' one.
                Dim previousCaption As String = "بلا حالة"
                If entry.PreviousStatus.HasValue Then
                    previousCaption = VelratoFatoraOrderPathService.GetStatusCaption(entry.PreviousStatus.Value)
                End If
                dt.Rows.Add(seq,
                            previousCaption,
                            VelratoFatoraOrderPathService.GetStatusCaption(entry.NewStatus),
                            entry.ChangedByUserName,
                            entry.ChangedAt.ToString("yyyy/MM/dd", CultureInfo.CurrentCulture),
                            entry.ChangedAt.ToString("HH:mm:ss", CultureInfo.CurrentCulture))
            Next
        End If

        GridControl1.DataSource = dt
        GridView1.MoveFirst()
    End Sub
End Class
