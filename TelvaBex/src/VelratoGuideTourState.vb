' Decides whether a guided tour may start from a given control, by checking the tour's entry
' conditions against the live form. StartFailure first calls SourceRoot, which climbs from the
' source control to the ancestor whose type matches the tour's identity. It then calls Matches,
' which reads each condition through TryRead and compares the value read with the condition's
' Expected value. Results have three states: True when every condition holds, False on any
' definite mismatch, and Nothing when a value could not be read or compared. All members are
' shared, and no state is kept between calls.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Tile
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns

''' <summary>
''' Evaluates guided-tour conditions against resolved metadata targets.
''' </summary>
Friend NotInheritable Class VelratoGuideTourState

    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Only the text before the first '@' in Identity is used as the type name. For example,
    ''' "FrmQaidMaly@journal" yields "FrmQaidMaly", and an identity with no '@' is used whole. The
    ''' walk starts at source itself and skips disposed controls. It returns Nothing when the
    ''' identity is blank or no ancestor matches.
    ''' </summary>
    Friend Shared Function SourceRoot(ByVal def As SilaGuideTourDef, ByVal source As Control) As Control
        If String.IsNullOrWhiteSpace(def.Identity) Then Return Nothing

        Dim c As Control = source
        Dim t As String = def.Identity.Split("@"c)(0)
        While c IsNot Nothing
            If Not c.IsDisposed AndAlso
               SilaGuideTourTargets.TypeMatches(c.GetType(), t) Then Return c
            c = c.Parent
        End While
        Return Nothing
    End Function
    ''' <summary>
    ''' A Nothing or empty sequence yields True. A condition that cannot be read or compared does
    ''' not stop the loop; it only marks the result as uncertain. A later definite mismatch still
    ''' returns False. For example, [unreadable, visible = True as expected] gives Nothing, while
    ''' [unreadable, visible False but True expected] gives False.
    ''' </summary>
    Friend Shared Function Matches(ByVal conditions As IEnumerable(Of VelratoGuideTourCondition), ByVal root As Control) As Boolean?
        If conditions Is Nothing Then Return True
        Dim uncertain As Boolean
        For Each condition In conditions
            ' The root is checked inside the loop, so an empty condition list succeeds even when
            ' there is no root.
            If root Is Nothing OrElse root.IsDisposed Then Return Nothing
            Dim actual As Object = Nothing
            If Not TryRead(root, condition, actual) Then
                uncertain = True
                Continue For
            End If
            Dim result As Boolean?
            ' Nothing only equals Nothing. A value compared against Nothing is a definite
            ' mismatch, not an uncertain result.
            If actual Is Nothing OrElse condition.Expected Is Nothing Then
                result = actual Is Nothing AndAlso condition.Expected Is Nothing
            ElseIf TypeOf actual Is Boolean AndAlso TypeOf condition.Expected Is Boolean Then
                result = CBool(actual) = CBool(condition.Expected)
            ElseIf TypeOf actual Is String AndAlso TypeOf condition.Expected Is String Then
                result = String.Equals(CStr(actual), CStr(condition.Expected), StringComparison.Ordinal)
            Else
                result = Nothing
            End If
            If Not result.HasValue Then
                uncertain = True
            ElseIf Not result.Value Then
                Return False
            End If
        Next
        ' New Boolean?() is Nothing, the uncertain result.
        Return If(uncertain, New Boolean?(), True)
    End Function

    ''' <summary>
    ''' Only "context" conditions are checked, and an uncertain result counts as no match. A
    ''' definition with no context conditions gives True, because Matches succeeds on an empty list.
    ''' </summary>
    Friend Shared Function ContextMatches(ByVal definition As SilaGuideTourDef, ByVal root As Control) As Boolean
        Dim result As Boolean? = Matches(definition.EntryWhen.Where(Function(condition)
                                                                        Return condition.Kind = "context"
                                                                    End Function), root)
        Return result.HasValue AndAlso result.Value
    End Function

    ''' <summary>
    ''' Views are collected by Name across every GridControl under root, and one is returned only
    ''' when exactly one view matches. Zero or duplicate matches give Nothing, so an ambiguous name
    ''' makes the condition unreadable instead of picking the first view.
    ''' </summary>
    Private Shared Function FindView(ByVal root As Control, ByVal name As String) As BaseView
        Dim candidates As New List(Of BaseView)
        For Each grid In SilaGuideTourTargets.Descendants(root).OfType(Of GridControl)()
            For Each v As BaseView In grid.ViewCollection
                If v.Name = name Then candidates.Add(v)
            Next
        Next
        Return If(candidates.Count = 1, candidates(0), Nothing)
    End Function

    ''' <summary>
    ''' A False return means "could not read", which Matches treats as uncertain. It does not mean
    ''' the condition failed. On True, actual holds the value that Matches compares with Expected.
    ''' </summary>
    Private Shared Function TryRead(ByVal root As Control,
                                    ByVal condition As VelratoGuideTourCondition,
                                    ByRef actual As Object) As Boolean
        Try
            Select Case condition.Kind
                Case "context"
                    Dim workspace As FrmQaidMaly = TryCast(root, FrmQaidMaly)
                    ' Context reads only apply to a FrmQaidMaly root with the "journalmode"
                    ' property. Every other combination is unreadable.
                    If workspace Is Nothing OrElse condition.Target <> "FrmQaidMaly" OrElse
                       condition.PropertyName <> "journalmode" Then Return False
                    ' When BarQaidTaswya is off, the mode is "journal" whatever BarQaidTaswya_Type
                    ' holds. When it is on, an unrecognised type makes the mode unreadable.
                    If Not workspace.BarQaidTaswya Then
                        actual = "journal"
                    ElseIf workspace.BarQaidTaswya_Type = "QaidTaswyaKhazena" Then
                        actual = "settlement-cash"
                    ElseIf workspace.BarQaidTaswya_Type = "QaidTaswyaCard" Then
                        actual = "settlement-card"
                    Else
                        Return False
                    End If
                    Return True
                Case "control", "tab"
                    Dim visual As Control = SilaGuideTourTargets.FindControl(root, condition.Target)
                    If visual Is Nothing OrElse visual.IsDisposed Then Return False
                    Select Case condition.PropertyName
                        Case "visible" : actual = visual.Visible
                        Case "enabled" : actual = visual.Enabled
                        Case "text" : actual = visual.Text
                        ' Whitespace-only text counts as empty.
                        Case "empty" : actual = String.IsNullOrWhiteSpace(visual.Text)
                        ' Blank text gives False and zero gives False. Text that cannot be parsed,
                        ' or a negative amount, makes the value unreadable. For example, "12.50"
                        ' gives True and "-3" gives no result. Parsing uses the current culture,
                        ' so the group and decimal separators follow the user's locale.
                        Case "positive"
                            If String.IsNullOrWhiteSpace(visual.Text) Then
                                actual = False
                            Else
                                Dim amount As Decimal
                                If Not Decimal.TryParse(
                                       visual.Text,
                                       System.Globalization.NumberStyles.Number,
                                       System.Globalization.CultureInfo.CurrentCulture,
                                       amount) OrElse amount < 0 Then Return False
                                actual = amount > 0
                            End If
                        Case "readonly"
                            ' BaseEdit is checked before TextBoxBase, so an editor's ReadOnly
                            ' setting comes from its Properties.
                            Dim toggle As BaseEdit = TryCast(visual, BaseEdit)
                            Dim textBox As TextBoxBase = TryCast(visual, TextBoxBase)
                            If toggle IsNot Nothing Then
                                actual = toggle.Properties.ReadOnly
                            ElseIf textBox IsNot Nothing Then
                                actual = textBox.ReadOnly
                            Else
                                Return False
                            End If
                        Case "checked"
                            Dim check As CheckEdit = TryCast(visual, CheckEdit)
                            Dim switch As ToggleSwitch = TryCast(visual, ToggleSwitch)
                            Dim box As CheckBox = TryCast(visual, CheckBox)
                            ' The checks run in a fixed order: CheckEdit, then ToggleSwitch, then
                            ' the WinForms CheckBox. Any other control type is unreadable.
                            If check IsNot Nothing Then
                                actual = check.Checked
                            ElseIf switch IsNot Nothing Then
                                actual = switch.IsOn
                            ElseIf box IsNot Nothing Then
                                actual = box.Checked
                            Else
                                Return False
                            End If
                        Case "pagevisible", "selected"
                            Dim page As XtraTabPage = TryCast(visual, XtraTabPage)
                            If page Is Nothing Then Return False
                            If condition.PropertyName = "pagevisible" Then
                                actual = page.PageVisible
                            Else
                                ' "selected" needs the page's direct parent to be its
                                ' XtraTabControl. It compares that control's selected page with
                                ' this page by reference.
                                Dim owner As XtraTabControl = TryCast(page.Parent, XtraTabControl)
                                If owner Is Nothing Then Return False
                                actual = Object.ReferenceEquals(owner.SelectedTabPage, page)
                            End If
                        Case Else
                            Return False
                    End Select
                    Return True
                Case "column"
                    ' A GridView found by the View name takes precedence. The TreeList lookup
                    ' below runs only when no single GridView has that name.
                    Dim grid As GridView = TryCast(FindView(root, condition.View), GridView)
                    If grid IsNot Nothing Then
                        ' When Field is set, a column is matched by FieldName and Target is
                        ' ignored. Otherwise it is matched by Name against Target.
                        Dim columns = grid.Columns.Cast(Of GridColumn)().Where(
                            Function(c) If(condition.Field = String.Empty,
                                c.Name = condition.Target,
                                c.FieldName = condition.Field)).ToList()
                        ' Exactly one column must match, and only its visibility can be read.
                        If columns.Count <> 1 OrElse condition.PropertyName <> "visible" Then Return False
                        actual = columns(0).Visible
                        Return True
                    End If
                    ' Here View is used as a control name rather than a view name.
                    Dim treeList As TreeList = TryCast(SilaGuideTourTargets.FindControl(root, condition.View), TreeList)
                    If treeList Is Nothing OrElse condition.PropertyName <> "visible" Then Return False
                    Dim treeColumns = treeList.Columns.Cast(Of TreeListColumn)().
                        Where(Function(c) If(condition.Field = String.Empty,
                            c.Name = condition.Target, c.FieldName = condition.Field)).ToList()
                    If treeColumns.Count <> 1 Then Return False
                    actual = treeColumns(0).Visible
                    Return True
                Case "bar"
                    ' The bar item must resolve to exactly one item.
                    Dim bars = SilaGuideTourTargets.NamedBars(root, condition.Target)
                    If bars.Count <> 1 Then Return False
                    Dim bar = bars(0)
                    Select Case condition.PropertyName
                        ' Any visibility setting other than Never counts as visible.
                        Case "visible" : actual = bar.Visibility <> BarItemVisibility.Never
                        Case "enabled" : actual = bar.Enabled
                        Case "onscreen"
                            ' "onscreen" is True when at least one link is visible and has a
                            ' non-empty screen rectangle. A bar item with no links gives False.
                            actual = bar.Links.Cast(Of BarItemLink)().Any(
                                Function(link) link.Visible AndAlso link.ScreenBounds.Width > 0 AndAlso link.ScreenBounds.Height > 0)
                        Case Else
                            Return False
                    End Select
                    Return True
                Case "tile"
                    Dim tile As TileView = TryCast(FindView(root, condition.View), TileView)
                    ' A tile view with no data source is unreadable, not empty.
                    If tile Is Nothing OrElse tile.GridControl Is Nothing OrElse tile.GridControl.DataSource Is Nothing Then Return False
                    Dim rows As New List(Of Integer)()
                    ' Row indices are mapped to handles, and negative handles are skipped. Key
                    ' values are formatted with the invariant culture before they are compared
                    ' with condition.Key as strings.
                    For i = 0 To tile.RowCount - 1
                        Dim handle = tile.GetVisibleRowHandle(i)
                        If handle >= 0 AndAlso Convert.ToString(tile.GetRowCellValue(handle, condition.KeyField), System.Globalization.CultureInfo.InvariantCulture) = condition.Key Then rows.Add(handle)
                    Next
                    ' A key that matches several rows is ambiguous and so unreadable.
                    If rows.Count > 1 Then Return False
                    If condition.PropertyName = "present" Then
                        actual = rows.Count = 1
                        Return True
                    End If
                    ' "allowed" needs exactly one row whose object is a home utility or a module
                    ' definition. A missing row, or any other row type, falls through as
                    ' unreadable.
                    If condition.PropertyName = "allowed" AndAlso rows.Count = 1 Then
                        Dim homeUtility = TryCast(tile.GetRow(rows(0)), VelratoWorkspaceHomeUtilityDefinition)
                        If homeUtility IsNot Nothing Then
                            actual = homeUtility.Allowed
                            Return True
                        End If
                        Dim moduleAction = TryCast(tile.GetRow(rows(0)), VelratoWorkspaceModuleDefinition)
                        If moduleAction IsNot Nothing Then
                            actual = moduleAction.HasCommands
                            Return True
                        End If
                    End If
                    Return False
                Case Else
                    Return False
            End Select
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An empty string means the tour may start; otherwise the return value names why it cannot.
    ''' Unlike ContextMatches, this checks every entry condition, not only those of kind "context".
    ''' </summary>
    Friend Shared Function StartFailure(ByVal def As SilaGuideTourDef, ByVal source As Control) As String
        Dim root = SourceRoot(def, source)
        If def.EntryRequiresCurrent AndAlso root Is Nothing Then Return "StateRequiresCurrentContext"
        ' Without a root, and when the tour does not require one, the entry conditions are skipped
        ' and the start is allowed.
        If root Is Nothing Then Return String.Empty
        Dim result = Matches(def.EntryWhen, root)
        ' Any unreadable or non-comparable condition blocks the start, unless another condition
        ' has already definitely failed.
        If Not result.HasValue Then Return "ContextStateUnknown"
        Return If(result.Value, String.Empty, "WrongContextState")
    End Function

End Class
