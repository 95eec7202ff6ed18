' Uploads a problem bundle to the active support ticket as separate attachments, and defines the
' record held for a voice message awaiting upload. The upload method first checks its inputs and
' copies the active ticket id. It then unpacks the bundle into named parts on a background thread
' and reads the ticket's current row version. It uploads the parts one at a time, and each upload
' returns the row version that the next upload uses. It relies on state shared across the partial
' form: the transport, the active ticket id, the bundle id and the lifetime cancellation token.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTreeList.Nodes
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Compression
Imports System.Management
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports CalbeRo
Imports TelvaBex.VelratoTicketService
Imports ZaldaTor.Core
Imports ZaldaTor.Episoding
Imports ZaldaTor.Mapping
Imports Renci.SshNet
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports DevExpress.XtraSpreadsheet.Utils
Imports DevExpress.Spreadsheet
Imports System.Numerics
Imports Telegram.Bot
Imports Telegram.Bot.Types
Imports Npgsql
Imports DevExpress.Xpo
Imports System.Speech
Imports System.Speech.Synthesis
Imports System.Speech.AudioFormat
Imports System.Speech.Synthesis.TtsEngine
Imports System.Text.Encoding
Imports DevExpress.XtraWizard
Imports System.ServiceProcess
Imports DevExpress.XtraCharts
Imports Tesseract
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports DevExpress.XtraPdfViewer
Imports Microsoft.Web.WebView2.Core
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPivotGrid.Data
Imports DevExpress.XtraDialogs.Native
Imports DevExpress.Office.PInvoke
Imports System.Text.Json
Imports Bunifu.BunifuPictureBox
Imports Bunifu.BunifuPictureBox.Frames
Imports NAudio.Wave
Imports DevExpress.XtraDialogs
Imports MessagingToolkit.QRCode.Codec
Imports DevExpress.XtraRichEdit.Layout
Imports DevExpress.XtraRichEdit.Commands
Imports System.Text.Encodings.Web
Imports MessagingToolkit.QRCode.Codec.Util
Imports DevExpress.Charts.Native
Imports DevExpress.Drawing.TouchGestures
Imports DevExpress.CodeParser
Imports System.Drawing.Printing
Imports System.Linq.Expressions
Imports Guna.UI.WinForms
Imports DevExpress.XtraPdfViewer.Native
Imports System.Net.Sockets
Imports Renci.SshNet.Messages
Imports DevExpress.XtraPivotGrid.Utils
Imports ZaldaTor.Text


Partial Public Class FrmZaldaTorClient
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Voice message upload state"

    ''' <summary>
    ''' Names three results of a voice upload attempt, with their numeric values fixed explicitly at
    ''' 0, 1 and 2.
    ''' </summary>
    Private Enum VoiceUploadAttemptOutcome
        Failed = 0
        Succeeded = 1
        RetryWithFreshVersion = 2
    End Enum

#End Region

#Region "Long file uploads (async pipeline)"

    ''' <summary>
    ''' ترفع حزمة المشكلة إلى التذكرة النشطة: توسّعها في الخلفية إلى أجزاء
    ''' ثم ترفع كل جزء مرفقاً مستقلاً.
    ''' </summary>
    Private Async Function UploadBundleToActiveTicketAsync(
            built As ProblemBundleResult) As Task(Of Boolean)
        Dim ticketId As Long
        ' With no transport, no positive ticket id or no bundle content, it returns False before
        ' any background work starts.
        If _transport Is Nothing OrElse _activeTicketId <= 0 OrElse built.Content Is Nothing Then
            Return False
        End If

        ' Copying the ticket id into a local makes every lambda below target the same ticket, even
        ' if the active ticket changes during an await.
        ticketId = _activeTicketId
        ' معرف الحزمة المستقر: إعادة الرفع تعطي كل جزء نفس المعرف بدل
        ' تكديس نسخٍ متطابقة.
        Dim uploadBaseId = _problemBundleID

        Try
            ' فك الحزمة إلى أجزائها بدل رفعها كحزمة واحدة غير شفافة.
            Dim parts As List(Of KeyValuePair(Of String, Byte())) = Await Task.Run(Function() ZaldaTorProblemBundle.ExpandForUpload(built.BundleName, built.Content), _lifetimeCancellation.Token)

            ' If the expansion yields nothing, it returns False without reading the ticket.
            If parts Is Nothing OrElse parts.Count = 0 Then Return False

            Dim rowVersion As Byte()
            Dim detailsData As DataSet = Await Task.Run(Function() _transport.GetTicketDetails(ticketId), _lifetimeCancellation.Token)
            If detailsData Is Nothing OrElse detailsData.Tables.Count = 0 OrElse detailsData.Tables(0).Rows.Count = 0 Then
                Return False
            End If

            ' The row version comes from the first row of the first table; a value that is not a
            ' Byte array throws here and ends up as False through the general catch.
            rowVersion = DirectCast(detailsData.Tables(0).Rows(0)("RowVersion"), Byte())

            For Each part In parts
                ' The id depends only on the bundle id and the part name, so the same part in the
                ' same bundle gets the same id on every run.
                Dim partUploadId = DeterministicUploadId(uploadBaseId, part.Key)
                ' Any part that is not a wave file is sent as Other.
                Dim attachment = New ZaldaTorPendingAttachment() With {
                    .UploadRequestId = partUploadId,
                    .FileName = part.Key,
                    .Content = part.Value,
                    .Kind = If(IsWaveAttachment(part.Key),
                               SupportAttachmentKind.VoiceMessage,
                               SupportAttachmentKind.Other)
                }
                ' Uploads must run in order, because each call takes the row version returned by
                ' the previous one. If a later part fails, the parts already uploaded stay on the
                ' ticket and the method returns False.
                rowVersion = Await Task.Run(Function() _transport.UploadAttachment(ticketId, attachment, rowVersion), _lifetimeCancellation.Token)
            Next
            Return True
        Catch ex As OperationCanceledException
            ' Cancellation goes back to the caller instead of being reported as an ordinary
            ' failure.
            Throw
        Catch
            ' Any other exception, from the transport or from the expansion, becomes a False
            ' result.
            Return False
        End Try
    End Function


#End Region

End Class

' ══════════════════════════════════════════════════════════════
'  رسالة صوتية في ذاكرة الإرسال قيد الرفع، مع مسار ملفها المؤقت.
' ══════════════════════════════════════════════════════════════
Friend NotInheritable Class PendingVoiceUpload
    ''' <summary>
    ''' Stores every argument as given, without checking it.
    ''' </summary>
    Public Sub New(ticketId As Long, rowVersion As Byte(),
                   fileName As String, content As Byte(),
                   scope As String, uploadRequestId As Guid,
                   filePath As String)
        Me.TicketId = ticketId
        Me.RowVersion = rowVersion
        Me.FileName = fileName
        Me.Content = content
        Me.Scope = scope
        Me.UploadRequestId = uploadRequestId
        Me.FilePath = filePath
    End Sub

    Public ReadOnly Property TicketId As Long
    ''' <summary>
    ''' RowVersion is the only settable property, so it can be replaced with a newer version while
    ''' the rest of the upload stays fixed.
    ''' </summary>
    Public Property RowVersion As Byte()
    Public ReadOnly Property FileName As String
    Public ReadOnly Property Content As Byte()
    Public ReadOnly Property Scope As String
    Public ReadOnly Property UploadRequestId As Guid
    Public ReadOnly Property FilePath As String
End Class
