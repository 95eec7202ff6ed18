' Bundles the individual actions for linking, stopping and resetting a branch copy into small step
' classes, whose public fields the caller fills before calling the methods. Each step takes a
' report callback. Half of the steps turn failure into a return value (False, -1, a "failed"
' status or an unsafe tuple) instead of throwing, and their filters never catch
' OutOfMemoryException. BranchLinkSteps reaches the profile and registry writers through
' State.Owner.
Partial Public Class FrmBranchServerSetup
    Inherits DevExpress.XtraEditors.XtraForm

    Partial Friend NotInheritable Class BranchLinkSteps
        Public Profile As SilaBranchLocalProfile
        Public RegistryEntry As VelratoBranchLocalCopyEntry
        Public LinkAdopter As Func(Of String, SilaBranchCompanyLinkResult)
        Public BranchConnection As String
        Public State As FrmBranchServerSetup.BranchLinkState

        Friend Function SaveProfile(report As Action(Of String)) As Boolean
            ' Saves the profile with the state's password, then writes the registry entry through
            ' the company connection, then clears the reset tombstone for the company database.
            ' None of these calls is guarded, so an exception stops the remaining steps and
            ' reaches the caller.
            State.Owner.ProfileSaver.Invoke(Profile, State.Password)
            State.Owner.RegistryWriter.Invoke(State.CompanyConnection, RegistryEntry)
            SilaBranchReset.ClearTombstone(Profile.CompanyDatabase)
            Return True
        End Function

        Friend Function AdoptLink(report As Action(Of String)) As SilaBranchCompanyLinkResult
            Try
                ' Any exception except OutOfMemoryException becomes a result with Status "failed"
                ' and an empty Line, so callers must check Status rather than catch.
                Return LinkAdopter.Invoke(BranchConnection)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Return New SilaBranchCompanyLinkResult With {.Status = "failed", .Line = String.Empty}
            End Try
        End Function
    End Class

    Friend NotInheritable Class BranchStopSteps
        Public Profile As SilaBranchLocalProfile
        Public CloudDeviceRemover As Func(Of String, Boolean)
        Public CompanyDatabase As String
        Public RegistryRemover As Func(Of String, Integer, Integer)
        Public CompanyConnection As String
        Public BranchId As Integer
        Public ProfileRemover As Action(Of String)
        Public ServiceReconfigurer As Func(Of Integer)

        Friend Function ReadRefreshSafety(report As Action(Of String)) As Tuple(Of Boolean, String)
            Try
                Dim safety As VelratoBranchRefreshSafety = SilaBranchSeedService.ReadRefreshSafety(Profile.ConnectionString(15))
                ' Pairs whether a refresh is safe with its explanatory sentence, and turns a null
                ' sentence into an empty string.
                Return Tuple.Create(safety.Safe, If(safety.Sentence, String.Empty))
            Catch exSql As SqlClient.SqlException When exSql.Number = 4060
                Return Tuple.Create(True, String.Empty)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                ' Any other failure counts as unsafe and returns a fixed message for the user.
                Return Tuple.Create(False, "تعذر التأكد من أن كل مستندات الفرع وصلت إلى الشركة. شغّل النسخة المحلية وأرسل ما بقي ثم أعد المحاولة.")
            End Try
        End Function

        Friend Function RemoveCloudDevice(report As Action(Of String)) As Boolean
            Try
                ' Both a thrown exception and a False from the remover yield False.
                Return CloudDeviceRemover.Invoke(CompanyDatabase)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Return False
            End Try
        End Function

        Friend Function RemoveRegistryAndProfile(report As Action(Of String)) As Boolean
            ' Removes the registry row before the local profile. A failure in either call
            ' propagates, so True means only that neither call threw.
            RegistryRemover.Invoke(CompanyConnection, BranchId)
            ProfileRemover.Invoke(CompanyDatabase)
            Return True
        End Function

        Friend Function ReconfigureService(report As Action(Of String)) As Integer
            Try
                Return ServiceReconfigurer.Invoke()
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                ' -1 signals that reconfiguring the service threw.
                Return -1
            End Try
        End Function
    End Class

    Friend NotInheritable Class BranchResetSteps
        Public Options As VelratoBranchResetOptions

        Friend Function Inventory(report As Action(Of String)) As List(Of VelratoBranchResetItem)
            Return SilaBranchReset.Inventory(Options)
        End Function

        Friend Function Apply(report As Action(Of String)) As VelratoBranchResetResult
            ' Unlike Inventory, this passes the report callback on to the reset.
            Return SilaBranchReset.Apply(Options, report)
        End Function
    End Class

End Class
