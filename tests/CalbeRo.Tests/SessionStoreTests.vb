Imports System.IO
Imports System.Reflection

Public Class SessionStoreTests
    <Fact>
    Public Sub LocalSessionRoundTripsThroughTheStore()
        ' The store lives under the per-user data folder; point that at a fresh temporary folder.
        Dim dataHome = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", dataHome)
        Try
            Dim sessions = New MVWhatsAppClient("token").Sessions
            sessions.SaveLocalSession(New MVWhatsAppSession With {.Id = 7, .ApiKey = " key ", .PhoneNumber = "20100", .Status = "Ready"})
            Assert.True(File.Exists(Path.Combine(dataHome, "CalbeRo", "Data", "sessions.db")))

            Dim stored = sessions.GetLocalSession()
            Assert.Equal(7, stored.Id)
            Assert.Equal("key", stored.ApiKey)
            Assert.Null(stored.Name)

            ' A later save replaces the earlier session.
            sessions.SaveLocalSession(New MVWhatsAppSession With {.Id = 8, .ApiKey = "k2", .PhoneNumber = "20101", .Status = "Pending"})
            Assert.Null(sessions.GetLocalSession())
            Assert.Equal(8, sessions.GetLocalSessions().Single().Id)

            Assert.Throws(Of ArgumentException)(Sub() sessions.SaveLocalSession(New MVWhatsAppSession With {.Id = 9, .PhoneNumber = "1"}))
            sessions.RemoveLocalSession(8)
            Assert.Empty(sessions.GetLocalSessions())
        Finally
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Nothing)
            If Directory.Exists(dataHome) Then Directory.Delete(dataHome, True)
        End Try
    End Sub

    <Fact>
    Public Sub CreateTableKeepsTheStoredSessions()
        Dim dataHome = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", dataHome)
        Try
            Dim sessions = New MVWhatsAppClient("token").Sessions
            sessions.SaveLocalSession(New MVWhatsAppSession With {.Id = 7, .ApiKey = "key", .PhoneNumber = "20100", .Status = "Ready"})

            Dim store = GetType(MVWhatsAppSessions).GetField("_sessionStore", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(sessions)
            store.GetType().GetMethod("CreateTable").Invoke(store, Nothing)
            Assert.Equal(7, sessions.GetLocalSessions().Single().Id)
        Finally
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Nothing)
            If Directory.Exists(dataHome) Then Directory.Delete(dataHome, True)
        End Try
    End Sub
End Class
