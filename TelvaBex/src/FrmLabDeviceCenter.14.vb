' Loads the current clinic's instruments on a background thread and binds them to the form,
' ignoring results from calls superseded by a newer one.
Imports System.Threading

Partial Public Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function LoadInstrumentsAsync() As Task(Of Boolean)
        ' Each call takes a new version; results are applied only if no later call has incremented
        ' it since.
        Dim version As Integer = Interlocked.Increment(instrumentsVersion)
        Dim connStr As String = ConnectionString
        Dim userId As Long = CurrentUser
        Dim clinic As Long = ClinicID
        Dim dt As DataTable = Nothing
        Dim readFailed As Boolean = False

        Try
            ' With no clinic, dt stays Nothing and is still bound below.
            If clinic > 0 Then
                dt = Await Task.Run(Function() LabDeviceConfigurationService.ReadInstruments(connStr, userId, clinic))
            End If
        Catch ex As Exception
            readFailed = True
            If IsLive() AndAlso version = instrumentsVersion Then
                SetStatus("تعذر تحميل أجهزة القسم: " & ex.Message, True)
            End If
        End Try

        If Not IsLive() OrElse version <> instrumentsVersion Then Return False
        ' On a failed read, an already bound list for the same clinic is kept instead of being
        ' cleared.
        If readFailed AndAlso instruments IsNot Nothing AndAlso instrumentsClinic = clinic Then Return False

        BindInstruments(dt)
        instrumentsClinic = clinic
        InstrumentSelected()
        Return Not readFailed
    End Function

End Class
