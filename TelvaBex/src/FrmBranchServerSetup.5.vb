' Fills the branch drop-down for the current company and loads its saved local branch profile,
' running blocking reads through RunAsync and refreshing the form with ApplyState afterward.
' LoadBranchesAsync reads the branch choices, tries once to create a main branch when none exist
' outside a branch database, and then preselects a branch. LoadProfileAsync keeps the loaded
' profile in the shared _profile field.
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports System.Net.Http.Headers


Partial Public Class FrmBranchServerSetup
    Inherits XtraForm

    Private Async Function LoadBranchesAsync() As Task
        ' Clearing first means every early exit leaves an empty, unselected list instead of stale
        ' entries.
        BranchChoice.Properties.Items.Clear()
        BranchChoice.SelectedIndex = -1

        Dim cs As String = String.Empty
        ' A failing connection reader counts as no connection string, so the method quietly stops
        ' without calling ApplyState.
        Try
            cs = CompanyConnectionReader.Invoke()
        Catch
        End Try
        If Not _online OrElse String.IsNullOrWhiteSpace(cs) Then
            Exit Function
        End If

        Dim company = CompanyDatabaseName()
        Dim profile As SilaBranchLocalProfile = Nothing
        Try
            profile = ProfileLoader.Invoke(company)
        Catch
        End Try

        Dim loaded As Tuple(Of List(Of Choice), Long) = Nothing
        Try
            loaded = Await ReadBranchChoicesAsync(cs)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Say("تعذرت قراءة فروع الشركة. تأكد من الاتصال ثم أعد فتح هذه الصفحة.")
            Exit Function
        End Try
        ' A main branch is created only when no branches came back and the form is not on a branch
        ' database. If creation or the reload fails, the empty result is kept and the no-branches
        ' message follows.
        If loaded.Item1.Count = 0 AndAlso Not _onBranchDatabase Then
            loaded = Await EnsureMainBranchAndReloadAsync(cs, loaded)
        End If

        For Each c In loaded.Item1
            BranchChoice.Properties.Items.Add(c)
        Next

        If loaded.Item1.Count = 0 Then
            Say("هذه الشركة بلا فروع. عرّف الفرع في البرنامج أولًا ثم أعد فتح هذه الصفحة.")
            ApplyState()
            Exit Function
        End If

        Dim ids = loaded.Item1.Select(Function(item) item.Id).ToList()
        Dim sessionBranch As Long = 0
        Try
            sessionBranch = SessionBranchReader.Invoke()
        Catch
        End Try

        ' The preselection order is the saved profile branch, then the session branch, then the
        ' Long returned with the choices, then the first item, and each candidate must be in the
        ' list. Example: profile 7, ids [3,5], session 5 picks 5, index 1.
        Dim pick As Long
        If profile IsNot Nothing AndAlso ids.Contains(profile.BranchID) Then
            pick = profile.BranchID
        ElseIf sessionBranch > 0 AndAlso ids.Contains(sessionBranch) Then
            pick = sessionBranch
        ElseIf loaded.Item2 > 0 AndAlso ids.Contains(loaded.Item2) Then
            pick = loaded.Item2
        Else
            pick = ids(0)
        End If

        BranchChoice.SelectedIndex = ids.IndexOf(pick)
        ApplyState()
    End Function

    Private Async Function ReadBranchChoicesAsync(cs As String) As Task(Of Tuple(Of List(Of Choice), Long))
        Return Await RunAsync(Of Tuple(Of List(Of Choice), Long))(Nothing, Function(report) ReadBranchChoices(cs))
    End Function

    Private Async Function EnsureMainBranchAndReloadAsync(cs As String, empty As Tuple(Of List(Of Choice), Long)) As Task(Of Tuple(Of List(Of Choice), Long))
        Dim created As Boolean = False
        Try
            created = Await RunAsync(Of Boolean)(Nothing, Function(report) Program.EnsureMainBranchFromName(cs))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
        ' Exceptions during creation leave created False, so a failed creation is silent here.
        If Not created Then Return empty

        Try
            Return Await ReadBranchChoicesAsync(cs)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return empty
        End Try
    End Function

    Private Async Function LoadProfileAsync() As Task
        Dim company = CompanyDatabaseName()
        _profile = Nothing
        ' With no company name, _profile stays Nothing and the form refreshes without loading
        ' anything.
        If company = String.Empty Then
            ApplyState()
            Exit Function
        End If
        Try
            _profile = Await RunAsync(Of SilaBranchLocalProfile)(Nothing, Function(report) ProfileLoader.Invoke(company))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            _profile = Nothing
        End Try
        ApplyState()
    End Function

End Class
