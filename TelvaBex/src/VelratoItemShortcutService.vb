' Plain data holders for item shortcut layouts: a set holds pages, each page holds its buttons,
' and a separate result records counts and the names of empty categories. Their only logic is
' choosing a button's display text.
Imports System.Collections.Generic

Public NotInheritable Class VelratoItemShortcutButton
    Public Property IDNumber As Long
    Public Property PageID As Long
    Public Property ItemID As Long
    Public Property DisplayOrder As Integer
    Public Property ButtonColor As Integer?
    Public Property Caption As String = ""
    Public Property ItemName As String = ""
    Public Property ItemSar As Decimal?

    Public ReadOnly Property DisplayText As String
        Get
            ' A null caption counts as empty, so Caption "  " with ItemName " Tea " yields "Tea",
            ' and both blank yields "".
            Dim caption_ = If(Me.Caption, "").Trim()
            If caption_.Length > 0 Then Return caption_
            Return If(Me.ItemName, "").Trim()
        End Get
    End Property
End Class

Public NotInheritable Class VelratoItemShortcutPage
    ''' <summary>
    ''' Each page creates its own list, and the property returns that same list, so callers add
    ''' buttons to it rather than replacing it.
    ''' </summary>
    Private _Buttons As New List(Of VelratoItemShortcutButton)

    Public Property IDNumber As Long
    Public Property SheetID As Long?
    Public Property PageName As String = ""
    Public Property DisplayOrder As Integer
    Public Property PageColor As Integer?
    Public Property IconKey As String = ""
    Public ReadOnly Property Buttons As List(Of VelratoItemShortcutButton)
        Get
            Return _Buttons
        End Get
    End Property
End Class

Public NotInheritable Class VelratoItemShortcutSet
    Private _Pages As New List(Of VelratoItemShortcutPage)

    Public Property SheetID As Long
    Public Property UsesOwnPages As Boolean
    Public Property SchemaReady As Boolean = True
    Public ReadOnly Property Pages As List(Of VelratoItemShortcutPage)
        Get
            Return _Pages
        End Get
    End Property
End Class

Public NotInheritable Class VelratoItemShortcutCategoryPagesResult
    ''' <summary>
    ''' Starts empty for each result and is filled by callers.
    ''' </summary>
    Private _EmptyCategories As New List(Of String)

    Public Property CreatedPages As Integer
    Public Property AddedItems As Integer
    Public ReadOnly Property EmptyCategories As List(Of String)
        Get
            Return _EmptyCategories
        End Get
    End Property
End Class
