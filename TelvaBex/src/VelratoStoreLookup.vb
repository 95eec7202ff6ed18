''' <summary>
''' Store lookup values combined with an editor that picks an item or a tree node and shows its
''' name. The chosen ID lives as text in idEditor, and the name shown lives in nameEditor. Bind must
''' run first, because it stores the repository that Search later uses to read data. IsItem decides
''' which table Bind reads and which search dialog Search opens. Search calls Bind again after a
''' selection, which reloads the name. The editor's button and keys either clear the selection or
''' start a search.
''' </summary>
Public Class VelratoStoreLookup

    Public Property StoreID As Long
    Public Property StoreName As String
    Public Property StoreTreeID As Long
    Public Property StoreTreeName As String
    Public Property BranchID As Long?
    Public Property BranchName As String = ""

    Public ReadOnly Property DisplayName As String
        Get
            Return If(StoreName, "")
        End Get
    End Property

    Private repository As VelratoStoreRepository
    Public Property IsItem As Boolean

    ''' <summary>
    ''' The ID is read back by parsing idEditor's text, so empty or non-numeric text reads as 0.
    ''' </summary>
    Public Property SelectedID As Long
        Get
            Dim value As Long
            Long.TryParse(idEditor.Text, value)
            Return value
        End Get
        Set(value As Long)
            idEditor.Text = value.ToString()
        End Set
    End Property

    Public Sub New()
        InitializeComponent()

        AddHandler nameEditor.ButtonClick,
            Sub(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
                ' The delete button clears both the ID and the name; any other button opens the
                ' search.
                If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then
                    SelectedID = 0
                    nameEditor.Text = ""
                    Return
                End If

                SilaStoreDesktop.TryAction(AddressOf Search)
            End Sub

        AddHandler nameEditor.KeyDown,
            Sub(sender As Object, e As KeyEventArgs)
                ' F4 and Enter start a search, and the key press is suppressed so the editor does
                ' not also handle it.
                If e.KeyCode = Keys.F4 OrElse e.KeyCode = Keys.Return Then
                    e.SuppressKeyPress = True
                    SilaStoreDesktop.TryAction(AddressOf Search)
                    Return
                End If

                ' Delete clears the selection the same way the delete button does.
                If e.KeyCode = Keys.Delete Then
                    SelectedID = 0
                    nameEditor.Text = ""
                End If
            End Sub
    End Sub

    Public Sub Bind(repo As VelratoStoreRepository, id As Long)
        ' The repository is kept for Search, which does nothing until it is set.
        repository = repo
        SelectedID = id

        ' IDs of zero or less mean nothing is selected, so no query is run.
        If id <= 0 Then
            nameEditor.Text = ""
            Return
        End If

        Dim query = If(IsItem,
                       "SELECT ItemName Name FROM dbo.TblItem WHERE ItemID=@id",
                       "SELECT TreeName Name FROM dbo.TblTree WHERE TreeID=@id")
        Dim table = repo.Read(query, "@id", id)

        ' The name is shown only when exactly one row matches. Otherwise the name is blank while
        ' the ID stays set.
        nameEditor.Text = If(table.Rows.Count = 1, CStr(table.Rows(0)("Name")), "")
    End Sub

    Private Sub Search()
        If repository Is Nothing Then Return

        If IsItem Then
            Using form As New FrmSearchItem()
                form.RememberStateKey = "VelratoStoreLookup"
                form.ShowDialog(FindForm())
                ' An ItemID of zero or less means the dialog closed without a selection, so the
                ' current binding is kept.
                If form.ItemID <= 0 Then Return

                Dim itemTypeTable = repository.Read("SELECT ItemType FROM dbo.TblItem WHERE ItemID=@id AND ISNULL(Del,0)=0",
                                                    "@id",
                                                    form.ItemID)
                ' The item must exist, must not be marked deleted (Del null or 0), and must have
                ' ItemType 1. Otherwise this throws before Bind runs, leaving the previous
                ' selection unchanged.
                If itemTypeTable.Rows.Count <> 1 OrElse CInt(itemTypeTable.Rows(0)(0)) <> 1 Then
                    Throw New InvalidOperationException("اختر صنفًا خدميًا لرسوم الشحن")
                End If

                Bind(repository, form.ItemID)
            End Using
        Else
            Using form As New FrmSearchTree With {
                .ChildOnly = True
            }
                form.ShowDialog(FindForm())
                ' ChildOnly is set on the dialog, and the lookup is rebound only when a tree ID
                ' above zero comes back.
                If form.TreeID > 0 Then Bind(repository, form.TreeID)
            End Using
        End If
    End Sub
End Class
