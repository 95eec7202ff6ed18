Imports System.Data.SqlClient

Partial Public Module SilaActivationRuntime

    ''' <summary>
    ''' The legacy-storage route of saving a verified licence state: callers have already entered
    ''' the legacy route, and every check on the state, the code and the device is made by
    ''' SaveModernLicenseStateCore.
    ''' </summary>
    Private Sub SaveModernLicenseStateLegacy(state As VelratoClientLicenseState, activationCode As String,
                                             ownerName As String, deviceFingerprint As String,
                                             allowActivationIdentityReplacement As Boolean)
        SaveModernLicenseStateCore(state, activationCode, ownerName, deviceFingerprint, allowActivationIdentityReplacement)
    End Sub
End Module

Partial Public Module SilaActivationRuntime

    ''' <summary>
    ''' A web user-seat request (acquire, release or status) sent to the activation server over
    ''' the activation connection, for the company's grouped agreement or its perpetual licence.
    ''' No procedure for seats is named elsewhere in the program, so the request goes to
    ''' lic.usp_UserSeat with the identity the other licence procedures take: a server that lacks
    ''' it answers error 2812 (read by the caller as seats not installed), an unreachable server
    ''' fails the connection (read as unavailable). Only the server's own reply can grant a seat.
    ''' </summary>
    Public Function ExecuteUserSeat(action As String, kind As String, userNo As Integer?, timeoutSeconds As Integer) As DataSet
        Dim work As SilaLicenseWork = CaptureLicenseWork()
        Dim businessId As Guid
        Dim code As String
        If work IsNot Nothing AndAlso work.Route = SilaLicenseRoute.Grouped Then
            If work.Context Is Nothing Then Throw New InvalidOperationException("GROUPED_CONTEXT_REQUIRED")
            businessId = work.Context.BusinessId
            code = work.Context.ActivationCode
        ElseIf HasPerpetualSeatLicense() Then
            businessId = LicenseSession.CompanyBusinessId(work)
            code = GlobalVariables.ActivationKeyCode
        Else
            Throw New InvalidOperationException(If(work IsNot Nothing AndAlso work.Route = SilaLicenseRoute.Legacy, "PERPETUAL_CONTEXT_REQUIRED", "GROUPED_CONTEXT_REQUIRED"))
        End If
        If businessId = Guid.Empty Then Throw New InvalidOperationException("BUSINESS_ID_REQUIRED")

        Dim data As New DataSet()
        Using connection As New SqlConnection(GetActivationConnectionString(timeoutSeconds)),
              command As New SqlCommand("lic.usp_UserSeat", connection)
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = Math.Max(1, timeoutSeconds)
            command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = LicenseSession.ReplacementPaths.AppCode
            command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = If(code, "").Trim()
            command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = GetCurrentDeviceFingerprint()
            command.Parameters.Add("@BusinessId", SqlDbType.UniqueIdentifier).Value = businessId
            command.Parameters.Add("@Action", SqlDbType.NVarChar, 20).Value = If(action, "")
            command.Parameters.Add("@Kind", SqlDbType.NVarChar, 20).Value = If(CObj(kind), DBNull.Value)
            command.Parameters.Add("@UserNo", SqlDbType.Int).Value = If(userNo.HasValue, CObj(userNo.Value), DBNull.Value)
            connection.Open()
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(data)
            End Using
        End Using
        Return data
    End Function
End Module
