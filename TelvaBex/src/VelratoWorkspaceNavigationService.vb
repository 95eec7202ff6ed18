''' <summary>
''' Tracks Workspace-module form instances and preserves lightweight MRU metadata.
''' </summary>
Public NotInheritable Class VelratoWorkspaceNavigationService

    ''' <summary>
    ''' Per-key record pairing a form with the sequence number of its last use; a higher LastUsed
    ''' means more recently used.
    ''' </summary>
    Private NotInheritable Class NavigationEntry
        Public Property ModuleKey As String
        Public Property ModuleForm As Form
        Public Property LastUsed As Long
    End Class

    ''' <summary>
    ''' Keys compare case-insensitively and are stored trimmed, so " Sales" and "sales" address the
    ''' same entry.
    ''' </summary>
    Private ReadOnly _entries As New Dictionary(Of String, NavigationEntry)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Monotonic counter stamped into LastUsed by TouchEntry; only Clear resets it.
    ''' </summary>
    Private _sequence As Long

    Public Sub New(Optional ByVal maximumRetainedModules As Integer = Integer.MaxValue)
        ' Values below 1 are raised to 1. The limit is only stored and exposed here.
        _MaximumRetainedModules = Math.Max(1, maximumRetainedModules)
    End Sub

    Public ReadOnly Property MaximumRetainedModules As Integer

    Public ReadOnly Property Count As Integer
        Get
            ' Disposed forms are purged first, so the count reflects live forms only.
            RemoveDisposedEntries()
            Return _entries.Count
        End Get
    End Property

    Public Function TryGet(ByVal moduleKey As String, ByRef moduleForm As Form) As Boolean
        moduleForm = Nothing
        ' Blank keys never match. The out value has already been set to Nothing, so it is defined
        ' on every False return.
        If String.IsNullOrWhiteSpace(moduleKey) Then Return False

        RemoveDisposedEntries()

        Dim normalizedKey As String = moduleKey.Trim()
        Dim entry As NavigationEntry = Nothing

        If _entries.TryGetValue(normalizedKey, entry) AndAlso
           entry IsNot Nothing AndAlso
           entry.ModuleForm IsNot Nothing AndAlso
           Not entry.ModuleForm.IsDisposed Then
            ' A successful lookup counts as a use and moves the entry to most recent.
            TouchEntry(entry)
            moduleForm = entry.ModuleForm
            Return True
        End If

        Return False
    End Function

    Public Function OpenOrActivate(ByVal moduleKey As String,
                                   ByVal factory As Func(Of Form)) As Form
        If String.IsNullOrWhiteSpace(moduleKey) Then Throw New ArgumentException("A module key is required.", NameOf(moduleKey))
        If factory Is Nothing Then Throw New ArgumentNullException(NameOf(factory))

        Dim normalizedKey As String = moduleKey.Trim()
        ' The stopwatch spans both lookup and factory, so each trace event records the full time
        ' taken to produce the form.
        Dim timer As Stopwatch = Stopwatch.StartNew()

        Try
            Dim existing As Form = Nothing
            ' TryGet touches the reused entry, so reuse updates the MRU order just as creation
            ' does.
            If TryGet(normalizedKey, existing) Then
                timer.Stop()
                SilaWorkspacePerformanceTrace.Write("navigation.reuse", normalizedKey, "durationMs=" & timer.ElapsedMilliseconds.ToString())
                Return existing
            End If

            Dim created As Form = factory()
            ' A null factory result is rejected here; the catch below traces it as a failure and
            ' rethrows.
            If created Is Nothing Then Throw New InvalidOperationException("The Workspace module factory returned no form.")

            Register(normalizedKey, created)
            timer.Stop()
            SilaWorkspacePerformanceTrace.Write("navigation.create", normalizedKey, "durationMs=" & timer.ElapsedMilliseconds.ToString())
            Return created
        Catch ex As Exception
            timer.Stop()
            SilaWorkspacePerformanceTrace.Write("navigation.failed", normalizedKey, "durationMs=" & timer.ElapsedMilliseconds.ToString() & ";exception=" & ex.GetType().Name)
            ' A bare Throw keeps the original stack trace after the failure event has been
            ' written.
            Throw
        End Try
    End Function

    Public Sub Register(ByVal moduleKey As String, ByVal moduleForm As Form)
        ' Invalid input is ignored silently here, whereas OpenOrActivate throws for a blank key.
        If String.IsNullOrWhiteSpace(moduleKey) OrElse moduleForm Is Nothing Then Return
        If moduleForm.IsDisposed Then Return

        RemoveDisposedEntries()

        Dim normalizedKey As String = moduleKey.Trim()
        Dim entry As NavigationEntry = Nothing

        If Not _entries.TryGetValue(normalizedKey, entry) OrElse entry Is Nothing Then
            entry = New NavigationEntry With {
                .ModuleKey = normalizedKey,
                .ModuleForm = moduleForm
            }
            _entries(normalizedKey) = entry
        Else
            ' Registering an existing key replaces its form without disposing the old one, and the
            ' entry is still touched.
            entry.ModuleForm = moduleForm
        End If

        TouchEntry(entry)
    End Sub

    Public Sub Touch(ByVal moduleForm As Form)
        If moduleForm Is Nothing Then Return

        RemoveDisposedEntries()

        ' Matching is by reference, using a linear scan of all entries; an unregistered form is
        ' ignored.
        Dim entry As NavigationEntry = _entries.Values.FirstOrDefault(
            Function(candidate) candidate.ModuleForm Is moduleForm)

        If entry IsNot Nothing Then
            TouchEntry(entry)
        End If
    End Sub

    Public Sub Remove(ByVal moduleForm As Form)
        If moduleForm Is Nothing Then Return

        ' Also drops null entries, and removes every key bound to this form if it was registered
        ' under several. The form itself is not disposed.
        Dim keys() As String = _entries.Where(Function(pair) pair.Value Is Nothing OrElse Object.ReferenceEquals(pair.Value.ModuleForm, moduleForm)) _
                                      .Select(Function(pair) pair.Key) _
                                      .ToArray()

        For Each key As String In keys
            _entries.Remove(key)
        Next
    End Sub

    Public Function GetEvictionCandidates(ByVal activeForm As Form) As List(Of Form)
        RemoveDisposedEntries()

        ' Results run from oldest use first and exclude the active form. For example, forms
        ' stamped 3, 7 and 5, with 7 active, yield the forms stamped 3 and then 5.
        Return _entries.Values _
                       .Where(Function(entry) entry IsNot Nothing AndAlso
                                              entry.ModuleForm IsNot Nothing AndAlso
                                              Not entry.ModuleForm.IsDisposed AndAlso
                                              Not Object.ReferenceEquals(entry.ModuleForm, activeForm)) _
                       .OrderBy(Function(entry) entry.LastUsed) _
                       .Select(Function(entry) entry.ModuleForm) _
                       .ToList()
    End Function

    Public Function GetRetainedModules() As List(Of Form)
        RemoveDisposedEntries()

        Return _entries.Values _
                       .Where(Function(entry) entry IsNot Nothing AndAlso
                                              entry.ModuleForm IsNot Nothing AndAlso
                                              Not entry.ModuleForm.IsDisposed) _
                       .OrderBy(Function(entry) entry.LastUsed) _
                       .Select(Function(entry) entry.ModuleForm) _
                       .ToList()
    End Function

    Public Sub Clear()
        ' The tracked forms are forgotten here but not disposed.
        _entries.Clear()
        _sequence = 0L
    End Sub

    Private Sub TouchEntry(ByVal entry As NavigationEntry)
        _sequence += 1L
        entry.LastUsed = _sequence
    End Sub

    Private Sub RemoveDisposedEntries()
        ' Keys are copied into an array first, because a dictionary cannot be modified while it is
        ' being enumerated.
        Dim disposedKeys() As String = _entries.Where(Function(pair) pair.Value Is Nothing OrElse pair.Value.ModuleForm Is Nothing OrElse pair.Value.ModuleForm.IsDisposed) _
                                      .Select(Function(pair) pair.Key) _
                                      .ToArray()

        For Each key As String In disposedKeys
            _entries.Remove(key)
        Next
    End Sub

End Class
