' Exercises the session part of MVWhatsAppClient against a real on-disk store and a faked HTTP
' endpoint. Each test points XDG_DATA_HOME at a fresh temporary folder before building the client.
' In Finally it clears the variable and deletes the folder, so nothing is left behind. Private
' fields are reached by reflection in two places: the store, to run CreateTable a second time, and
' the sender client, to swap in an HttpClient backed by FixedReply. xUnit runs the tests of one
' class one after another, so the process-wide variable is not contended between them.
Imports System.IO
Imports System.Reflection

Public Class SessionStoreTests
    ''' <summary>
    ''' Saves a session and reads it back. It then shows that a second save replaces the first, that
    ''' a save without an ApiKey is refused, and that removal empties the store.
    ''' </summary>
    <Fact>
    Public Sub LocalSessionRoundTripsThroughTheStore()
        ' The store lives under the per-user data folder; point that at a fresh temporary folder.
        Dim dataHome = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        ' The variable is set before the client is made, and the assertion after the first save
        ' shows the database lands under it at CalbeRo/Data/sessions.db.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", dataHome)
        Try
            Dim sessions = New MVWhatsAppClient("token").Sessions
            ' The ApiKey is given with spaces around it; the read-back below shows it comes back
            ' as "key".
            sessions.SaveLocalSession(New MVWhatsAppSession With {.Id = 7, .ApiKey = " key ", .PhoneNumber = "20100", .Status = "Ready"})
            Assert.True(File.Exists(Path.Combine(dataHome, "CalbeRo", "Data", "sessions.db")))

            Dim stored = sessions.GetLocalSession()
            Assert.Equal(7, stored.Id)
            Assert.Equal("key", stored.ApiKey)
            ' Name was never set and comes back null, not empty.
            Assert.Null(stored.Name)

            ' A later save replaces the earlier session.
            sessions.SaveLocalSession(New MVWhatsAppSession With {.Id = 8, .ApiKey = "k2", .PhoneNumber = "20101", .Status = "Pending"})
            ' GetLocalSession returns null here although GetLocalSessions holds session 8, so the
            ' two readers differ for this Pending session.
            Assert.Null(sessions.GetLocalSession())
            Assert.Equal(8, sessions.GetLocalSessions().Single().Id)

            ' This session has no ApiKey, and saving it throws ArgumentException.
            Assert.Throws(Of ArgumentException)(Sub() sessions.SaveLocalSession(New MVWhatsAppSession With {.Id = 9, .PhoneNumber = "1"}))
            sessions.RemoveLocalSession(8)
            Assert.Empty(sessions.GetLocalSessions())
        Finally
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Nothing)
            ' The recursive delete also removes the CalbeRo/Data subfolders the store created.
            If Directory.Exists(dataHome) Then Directory.Delete(dataHome, True)
        End Try
    End Sub

    ''' <summary>
    ''' Running the store's CreateTable again on an existing database must keep the rows already
    ''' saved.
    ''' </summary>
    <Fact>
    Public Sub CreateTableKeepsTheStoredSessions()
        Dim dataHome = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", dataHome)
        Try
            Dim sessions = New MVWhatsAppClient("token").Sessions
            sessions.SaveLocalSession(New MVWhatsAppSession With {.Id = 7, .ApiKey = "key", .PhoneNumber = "20100", .Status = "Ready"})

            ' The private _sessionStore field is fetched by its exact name, so renaming that field
            ' breaks this test.
            Dim store = GetType(MVWhatsAppSessions).GetField("_sessionStore", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(sessions)
            ' CreateTable is looked up by name and invoked with no arguments on the live store.
            store.GetType().GetMethod("CreateTable").Invoke(store, Nothing)
            Assert.Equal(7, sessions.GetLocalSessions().Single().Id)
        Finally
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Nothing)
            If Directory.Exists(dataHome) Then Directory.Delete(dataHome, True)
        End Try
    End Sub

    ''' <summary>Answers every request with one fixed JSON body, so no request leaves the machine.</summary>
    Private Class FixedReply
        Inherits Net.Http.HttpMessageHandler

        ''' <summary>
        ''' Set by each test to the JSON that every request receives.
        ''' </summary>
        Public Body As String

        ''' <summary>
        ''' Every request gets 200 OK with Body, whatever its method or URL.
        ''' </summary>
        Protected Overrides Function SendAsync(request As Net.Http.HttpRequestMessage, cancellationToken As Threading.CancellationToken) As Task(Of Net.Http.HttpResponseMessage)
            Return Task.FromResult(New Net.Http.HttpResponseMessage(Net.HttpStatusCode.OK) With {.Content = New Net.Http.StringContent(Body)})
        End Function
    End Class

    <Fact>
    Public Sub SessionLogsPageReadsThePagingAndEntryFields()
        Dim dataHome = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", dataHome)
        Try
            Dim sessions = New MVWhatsAppClient("token").Sessions
            Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
            Dim wasender = GetType(MVWhatsAppSessions).GetField("_wasenderClient", flags).GetValue(sessions)
            ' The body nests the page inside data.data: current_page 2, last_page 3, per_page 20,
            ' total 41, and one entry for session 5.
            Dim reply As New FixedReply With {.Body = "{""success"":true,""data"":{""current_page"":2,""data"":[{""id"":11,""whatsapp_session_id"":5,""event_type"":""connected"",""status"":""ok"",""occurred_at"":""2026-01-02T03:04:05Z""}],""last_page"":3,""per_page"":20,""total"":41}}"}
            ' Replaces the private HttpClient of the sender client; BaseAddress gives relative
            ' request paths a URI to resolve against.
            GetType(MVWasenderClient).GetField("_httpClient", flags).SetValue(wasender, New Net.Http.HttpClient(reply) With {.BaseAddress = New Uri("http://localhost/")})

            ' Blocking on Result does not hang, because FixedReply returns an already completed
            ' task.
            Dim page = sessions.GetSessionLogsAsync(5, 2, 20).Result
            Assert.Equal({2, 3, 20, 41}, {page.CurrentPage, page.LastPage, page.PerPage, page.Total})
            Dim entry = page.Data.Single()
            Assert.Equal(5, entry.WhatsAppSessionId)
            Assert.Equal("connected", entry.EventType)
            ' occurred_at ends in Z, so after conversion to universal time it matches the UTC
            ' components written in the body.
            Assert.Equal(New Date(2026, 1, 2, 3, 4, 5), entry.OccurredAt.Value.ToUniversalTime())
        Finally
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Nothing)
            If Directory.Exists(dataHome) Then Directory.Delete(dataHome, True)
        End Try
    End Sub
End Class
