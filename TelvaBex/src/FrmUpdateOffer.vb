' Shows an update offer as a dialog and reports the user's choice back to the caller. On load, it
' fills the description with the offer's version and asks SilaClientUpdateChannel.ParseWhatsNew
' for a title and bullet list, then adds one right-to-left label per bullet to HighlightsPanel.
' The two buttons close the form with OK, or with Cancel plus SnoozeRequested.
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Public Class FrmUpdateOffer
    Inherits DevExpress.XtraEditors.XtraForm

    Private ReadOnly _offer As SilaClientUpdateOffer
    ''' <summary>
    ''' Only the Later button sets this to True; closing the form any other way leaves it False, so
    ''' read it together with DialogResult.
    ''' </summary>
    Public Property SnoozeRequested As Boolean

    Public Sub New(offer As SilaClientUpdateOffer)
        MyBase.New()
        InitializeComponent()
        _offer = offer
    End Sub

    Private Sub FrmUpdateOffer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' A null offer gives an empty version instead of throwing.
            Dim version As String = If(_offer Is Nothing, "", Convert.ToString(_offer.Version))
            DescriptionLabel.Text = "الإصدار " & version & " من نظام سيلا جاهز للتنزيل، ولا يُفقد منه أي بيان."

            Dim title As String = Nothing
            Dim bullets As New List(Of String)()
            ' Title and bullets are read back after this call; an empty title or list falls back
            ' to the defaults below.
            SilaClientUpdateChannel.ParseWhatsNew(If(_offer Is Nothing, Nothing, _offer.WhatsNewJson),
                                                  If(_offer Is Nothing, Nothing, _offer.NotesAr),
                                                  title, bullets)

            If String.IsNullOrWhiteSpace(title) Then
                title = "تحديثات وإصلاحات"
            End If
            WhatsNewTitle.Text = title

            If bullets.Count = 0 Then
                bullets.Add("تحسينات في سرعة البرنامج وإصلاح أخطاء أبلغ عنها العملاء.")
            End If

            For Each item As String In bullets
                Dim bullet As New DevExpress.XtraEditors.LabelControl()
                bullet.Text = "•  " & item
                bullet.AutoSize = True
                bullet.Margin = New Padding(12, 4, 8, 4)
                bullet.RightToLeft = RightToLeft.Yes
                HighlightsPanel.Controls.Add(bullet)
            Next

            StatusLabel.Text = "اضغط «حدّث الآن» للتنزيل، أو «لاحقًا» للتذكير غدًا؛ يُطبَّق التحديث عند إعادة تشغيل البرنامج."
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
            StatusLabel.Text = "تعذّر عرض تفاصيل التحديث: " & ex.Message
        End Try
    End Sub

    Private Sub BtnUpdateNow_Click(sender As Object, e As EventArgs) Handles BtnUpdateNow.Click
        ' OK with SnoozeRequested still False separates this choice from Later.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub BtnLater_Click(sender As Object, e As EventArgs) Handles BtnLater.Click
        SnoozeRequested = True
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
