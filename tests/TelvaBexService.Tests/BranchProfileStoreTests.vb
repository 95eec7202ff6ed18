' Round-trips branch profiles through the store's file, whose folder comes from the
' VELRATO_BRANCH_PROFILE_ROOT variable. Each test points that variable at a fresh temp folder,
' then clears it and deletes the folder in Finally. The password goes to Save separately: it is
' missing from the file text but comes back in the connection string. The second test checks that
' a probe that found no file is not remembered.
Imports System.IO
Imports TelvaBex.Service

Public Class BranchProfileStoreTests
    <Fact>
    Public Sub ProfilesRoundTripThroughTheProtectedFile()
        Dim root = Path.Combine(Path.GetTempPath(), "svc-branch-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("VELRATO_BRANCH_PROFILE_ROOT", root)
        Try
            ' The saves use " Shop " and "SHOP" and end up as one profile, the second replacing
            ' the first, so the key is trimmed and compared without regard to case.
            VelratoBranchProfileStore.Save(New VelratoBranchLocalProfile With {
                .CompanyDatabase = " Shop ", .CompanyName = "Old", .Server = "srv", .Database = "ShopLocal", .Login = "branch"}, "first")
            VelratoBranchProfileStore.Save(New VelratoBranchLocalProfile With {
                .CompanyDatabase = "SHOP", .CompanyName = "Shop Co", .Server = "srv", .Database = "ShopLocal", .Login = "branch", .BranchID = 4}, "s3cret")
            ' A newer stamp makes the store read the file back instead of its own cache.
            File.SetLastWriteTimeUtc(VelratoBranchProfileStore.FilePath, Date.UtcNow.AddMinutes(1))

            ' Single fails if the two saves produced two profiles.
            Dim loaded = VelratoBranchProfileStore.ListAll().Single()
            Assert.Equal("SHOP", loaded.CompanyDatabase)
            Assert.Equal("Shop Co", loaded.CompanyName)
            Assert.Equal(4, loaded.BranchID)
            Assert.Contains("Password=s3cret", loaded.ConnectionString(15))
            ' A lookup by "shop" finds the profile saved as SHOP.
            Assert.NotNull(VelratoBranchProfileStore.TryLoad("shop"))
            Assert.DoesNotContain("s3cret", File.ReadAllText(VelratoBranchProfileStore.FilePath))

            ' Removing the last profile deletes the file itself, not just its entry.
            VelratoBranchProfileStore.Remove("Shop")
            Assert.False(File.Exists(VelratoBranchProfileStore.FilePath))
            Assert.Empty(VelratoBranchProfileStore.ListAll())
        Finally
            Environment.SetEnvironmentVariable("VELRATO_BRANCH_PROFILE_ROOT", Nothing)
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub AFileSavedByAnotherProcessIsFoundAfterAProbeFoundNone()
        Dim other = Path.Combine(Path.GetTempPath(), "svc-branch-" & Guid.NewGuid().ToString("N"))
        Dim root = Path.Combine(Path.GetTempPath(), "svc-branch-" & Guid.NewGuid().ToString("N"))
        Try
            Environment.SetEnvironmentVariable("VELRATO_BRANCH_PROFILE_ROOT", other)
            VelratoBranchProfileStore.Save(New VelratoBranchLocalProfile With {
                .CompanyDatabase = "Shop", .CompanyName = "Shop Co", .Server = "srv", .Database = "ShopLocal", .Login = "branch"}, "s3cret")
            ' The bytes written under the first root are kept to act as the file another process
            ' writes.
            Dim saved = File.ReadAllBytes(VelratoBranchProfileStore.FilePath)

            Environment.SetEnvironmentVariable("VELRATO_BRANCH_PROFILE_ROOT", root)
            ' This probe finds nothing, and the store must not hold on to that empty result once
            ' the file appears.
            Assert.Empty(VelratoBranchProfileStore.ListAll())
            ' Another process now writes the file at this path.
            Directory.CreateDirectory(root)
            File.WriteAllBytes(VelratoBranchProfileStore.FilePath, saved)

            Assert.Equal("Shop Co", VelratoBranchProfileStore.ListAll().Single().CompanyName)
        Finally
            Environment.SetEnvironmentVariable("VELRATO_BRANCH_PROFILE_ROOT", Nothing)
            If Directory.Exists(other) Then Directory.Delete(other, True)
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Try
    End Sub
End Class
