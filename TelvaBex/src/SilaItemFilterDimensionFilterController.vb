' Keeps a group combo box and a dependent classification combo box in step with lookup data loaded
' through SilaItemFilterDimensionService and with the nullable IDs the caller reads back. Refresh
' or RefreshAsync must run first, because they fill the lists that the find, apply and change
' methods search. They also re-select the stored IDs and throw when either ID no longer resolves.
' The caller forwards editor changes and button presses to the Changed and Handle methods. The
' shared _binding flag is set while the controller rewrites the editors itself, so the change
' handlers return early during those writes.
Imports System.Threading
Imports System.Threading.Tasks
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Public NotInheritable Class SilaItemFilterDimensionFilterController

    Private ReadOnly _groupEditor As ComboBoxEdit
    Private ReadOnly _classificationEditor As ComboBoxEdit
    ''' <summary>
    ''' Trimmed once here; an empty value makes Refresh and RefreshAsync throw before any load.
    ''' </summary>
    Private ReadOnly _connectionString As String
    Private ReadOnly _includeInactive As Boolean

    Private _groups As New List(Of VelratoItemFilterGroupLookup)
    Private _classifications As New List(Of VelratoItemFilterClassificationLookup)
    ''' <summary>
    ''' Whole classification list from the last RefreshAsync snapshot, filtered in memory by
    ''' GroupChangedAsync; Refresh never sets it, so it stays empty until RefreshAsync has run.
    ''' </summary>
    Private _allClassifications As New List(Of VelratoItemFilterClassificationLookup)
    ''' <summary>
    ''' True only inside Try blocks whose Finally resets it, so an exception cannot leave the
    ''' handlers muted.
    ''' </summary>
    Private _binding As Boolean

    Public Sub New(ByVal groupEditor As ComboBoxEdit,
                   ByVal classificationEditor As ComboBoxEdit,
                   ByVal connectionString As String,
                   Optional ByVal includeInactive As Boolean = True)
        If groupEditor Is Nothing Then Throw New ArgumentNullException(NameOf(groupEditor))
        If classificationEditor Is Nothing Then Throw New ArgumentNullException(NameOf(classificationEditor))

        _groupEditor = groupEditor
        _classificationEditor = classificationEditor
        _connectionString = If(connectionString, "").Trim()
        _includeInactive = includeInactive
    End Sub

    Public Property SelectedGroupID As Long?
    Public Property SelectedClassificationID As Long?

    Public ReadOnly Property IsBinding As Boolean
        Get
            Return _binding
        End Get
    End Property

    ''' <summary>
    ''' Refresh throws if either ID is not found in the reloaded lists.
    ''' </summary>
    Public Sub SelectValues(ByVal groupID As Long?, ByVal classificationID As Long?)
        Me.SelectedGroupID = groupID
        Me.SelectedClassificationID = classificationID
        Me.Refresh()
    End Sub

    Public ReadOnly Property SelectedGroupName As String
        Get
            Return _groupEditor.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property SelectedClassificationName As String
        Get
            Return _classificationEditor.Text.Trim()
        End Get
    End Property

    Public Sub Refresh()
        If _connectionString = "" Then Throw New InvalidOperationException("اتصال قاعدة البيانات غير متاح.")

        ' Captured first because ApplyGroup and ApplyClassification reset both properties to
        ' Nothing before matching.
        Dim groupID As Long? = Me.SelectedGroupID
        Dim classificationID As Long? = Me.SelectedClassificationID

        _groups = SilaItemFilterDimensionService.LoadGroups(_connectionString, _includeInactive)

        Try
            _binding = True
            _groupEditor.Properties.Items.Clear()
            For Each g In _groups
                _groupEditor.Properties.Items.Add(g.DisplayName)
            Next
            ApplyGroup(groupID)
            ' Classifications are loaded for the requested groupID, not the resolved one, and the
            ' classification is then matched only within that list.
            LoadClassifications(groupID)
            ApplyClassification(classificationID)
            ' A requested ID that is now Nothing was not found; the editors stay blank when this
            ' throws.
            If groupID.HasValue AndAlso Not Me.SelectedGroupID.HasValue Then
                Throw New InvalidOperationException("المجموعة المحددة لم تعد متاحة. أعد اختيار الفلتر.")
            End If
            If classificationID.HasValue AndAlso Not Me.SelectedClassificationID.HasValue Then
                Throw New InvalidOperationException("التصنيف المحدد لا يتبع المجموعة أو لم يعد متاحاً.")
            End If
        Finally
            _binding = False
        End Try
    End Sub

    Public Sub Clear()
        Try
            _binding = True
            Me.SelectedGroupID = Nothing
            Me.SelectedClassificationID = Nothing
            _groupEditor.Text = ""
            _classificationEditor.Text = ""
            _classificationEditor.Properties.Items.Clear()
            _classifications.Clear()
            ' Passing Nothing leaves the classification list to whatever the service returns for
            ' no group.
            LoadClassifications(Nothing)
        Finally
            _binding = False
        End Try
    End Sub

    ''' <summary>
    ''' Unmatched group text resolves to Nothing; an unchanged ID returns early, so retyping the
    ''' same group keeps the chosen classification.
    ''' </summary>
    Public Sub GroupChanged()
        If _binding Then Return

        Dim previousGroupID = Me.SelectedGroupID
        Me.SelectedGroupID = FindGroup(_groupEditor.Text)?.FilterGroupID
        If Nullable.Equals(previousGroupID, Me.SelectedGroupID) Then Return

        Try
            _binding = True
            ' The old classification belongs to the previous group, so it is cleared before the
            ' list is reloaded from the database.
            Me.SelectedClassificationID = Nothing
            _classificationEditor.Text = ""
            LoadClassifications(Me.SelectedGroupID)
        Finally
            _binding = False
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as GroupChanged, but filters _allClassifications in memory instead of querying,
    ''' and always completes synchronously.
    ''' </summary>
    Public Function GroupChangedAsync(ByVal cancellationToken As CancellationToken) As Task
        If _binding Then Return Task.CompletedTask

        cancellationToken.ThrowIfCancellationRequested()

        Dim previousGroupID = Me.SelectedGroupID
        Me.SelectedGroupID = FindGroup(_groupEditor.Text)?.FilterGroupID
        If Nullable.Equals(previousGroupID, Me.SelectedGroupID) Then Return Task.CompletedTask

        Try
            _binding = True
            Me.SelectedClassificationID = Nothing
            _classificationEditor.Text = ""
            _classificationEditor.Properties.Items.Clear()
            _classifications = SelectClassifications(_allClassifications, Me.SelectedGroupID)
            For Each c In _classifications
                _classificationEditor.Properties.Items.Add(c.DisplayName)
            Next
        Finally
            _binding = False
        End Try

        Return Task.CompletedTask
    End Function

    Public Sub ClassificationChanged()
        If _binding Then Return

        Dim item = FindClassification(_classificationEditor.Text)
        ' The match must belong to the current group: text naming a classification of group 3
        ' while group 5 is selected gives Nothing.
        If item IsNot Nothing AndAlso Nullable.Equals(item.FilterGroupID, Me.SelectedGroupID) Then
            Me.SelectedClassificationID = item.FilterClassificationID
        Else
            Me.SelectedClassificationID = Nothing
        End If
    End Sub

    Public Sub HandleGroupButtonClick(ByVal e As ButtonPressedEventArgs)
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' Deleting the group also clears the classification, since a classification depends on
            ' its group.
            Me.Clear()
        Else
            _groupEditor.ShowPopup()
        End If
    End Sub

    Public Sub HandleClassificationButtonClick(ByVal e As ButtonPressedEventArgs)
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' Only the classification is cleared; the group selection is kept.
            Me.SelectedClassificationID = Nothing
            _classificationEditor.Text = ""
        Else
            _classificationEditor.ShowPopup()
        End If
    End Sub

    Private Sub LoadClassifications(ByVal groupID As Long?)
        _classifications = New List(Of VelratoItemFilterClassificationLookup)()
        _classificationEditor.Properties.Items.Clear()
        ' Replaces both the cached list and the editor items, so later lookups see only this
        ' group's classifications.
        _classifications = SilaItemFilterDimensionService.LoadClassifications(_connectionString, groupID, _includeInactive)
        For Each c In _classifications
            _classificationEditor.Properties.Items.Add(c.DisplayName)
        Next
    End Sub

    ''' <summary>
    ''' Example: groupID 5 keeps only items whose FilterGroupID is 5; Nothing, 0 or -1 return an
    ''' empty list without scanning the source.
    ''' </summary>
    Private Shared Function SelectClassifications(ByVal source As IEnumerable(Of VelratoItemFilterClassificationLookup), ByVal groupID As Long?) As List(Of VelratoItemFilterClassificationLookup)
        Dim result As New List(Of VelratoItemFilterClassificationLookup)()
        If source Is Nothing OrElse Not groupID.HasValue OrElse groupID.Value <= 0 Then Return result

        For Each item In source
            If item.FilterGroupID = groupID.Value Then result.Add(item)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Resets first, then takes the first match; an unknown ID leaves the ID Nothing and the text
    ''' blank.
    ''' </summary>
    Private Sub ApplyGroup(ByVal groupID As Long?)
        Me.SelectedGroupID = Nothing
        _groupEditor.Text = ""
        If Not groupID.HasValue Then Return

        For Each item In _groups
            If item.FilterGroupID = groupID.Value Then
                Me.SelectedGroupID = groupID
                _groupEditor.Text = item.DisplayName
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Searches only the current _classifications, so an ID from another group is not found and
    ''' ends up Nothing.
    ''' </summary>
    Private Sub ApplyClassification(ByVal classificationID As Long?)
        Me.SelectedClassificationID = Nothing
        _classificationEditor.Text = ""
        If Not classificationID.HasValue Then Return

        For Each item In _classifications
            If item.FilterClassificationID = classificationID.Value Then
                Me.SelectedClassificationID = classificationID
                _classificationEditor.Text = item.DisplayName
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Compares the normalized text against GroupName rather than DisplayName, ignoring case under
    ''' the current culture; with duplicate names the first one wins.
    ''' </summary>
    Private Function FindGroup(ByVal text As String) As VelratoItemFilterGroupLookup
        Dim value = NormalizeDisplayText(text)
        For Each item In _groups
            If String.Equals(item.GroupName, value, StringComparison.CurrentCultureIgnoreCase) Then Return item
        Next
        Return Nothing
    End Function

    Private Function FindClassification(ByVal text As String) As VelratoItemFilterClassificationLookup
        Dim value = NormalizeDisplayText(text)
        For Each item In _classifications
            If String.Equals(item.ClassificationName, value, StringComparison.CurrentCultureIgnoreCase) Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Null becomes "". A trailing fixed parenthesized suffix is stripped so that display text can
    ''' match the plain name, e.g. "Tools" followed by that suffix becomes "Tools".
    ''' </summary>
    Private Shared Function NormalizeDisplayText(ByVal text As String) As String
        Dim value = If(text, "").Trim()
        If value.EndsWith(" (موقوف)", StringComparison.CurrentCulture) Then
            value = value.Substring(0, value.Length - " (موقوف)".Length).Trim()
        End If
        Return value
    End Function

    Public Async Function RefreshAsync(ByVal cancellationToken As CancellationToken) As Task
        If _connectionString = "" Then Throw New InvalidOperationException("اتصال قاعدة البيانات غير متاح.")

        Dim groupID As Long? = Me.SelectedGroupID
        Dim classificationID As Long? = Me.SelectedClassificationID
        ' Both lists arrive in one snapshot, and the controller awaits it before touching any
        ' field or editor.
        Dim snapshot = Await SilaItemFilterDimensionService.LoadLookupSnapshotAsync(_connectionString, _includeInactive, cancellationToken)
        Dim loadedGroups = snapshot.Groups
        ' Filtered by the group stored before the load, matching what ApplyGroup will try to
        ' re-select.
        Dim loadedClassifications = SelectClassifications(snapshot.Classifications, groupID)

        ' A cancellation seen here leaves every field and editor unchanged.
        cancellationToken.ThrowIfCancellationRequested()

        Try
            _binding = True
            _groups = loadedGroups
            _classifications = loadedClassifications
            _allClassifications = snapshot.Classifications
            _groupEditor.Properties.Items.Clear()
            For Each g In _groups
                _groupEditor.Properties.Items.Add(g.DisplayName)
            Next
            ApplyGroup(groupID)
            _classificationEditor.Properties.Items.Clear()
            For Each c In _classifications
                _classificationEditor.Properties.Items.Add(c.DisplayName)
            Next
            ApplyClassification(classificationID)
            ' As in Refresh, a stored ID that did not resolve throws after the editors have been
            ' rebuilt.
            If groupID.HasValue AndAlso Not Me.SelectedGroupID.HasValue Then
                Throw New InvalidOperationException("المجموعة المحددة لم تعد متاحة. أعد اختيار الفلتر.")
            End If
            If classificationID.HasValue AndAlso Not Me.SelectedClassificationID.HasValue Then
                Throw New InvalidOperationException("التصنيف المحدد لا يتبع المجموعة أو لم يعد متاحاً.")
            End If
        Finally
            _binding = False
        End Try
    End Function
End Class
