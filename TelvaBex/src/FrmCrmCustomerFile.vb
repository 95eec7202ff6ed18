' Shows one customer's CRM file in a form built around a card party id. Open it through
' OpenForParty, which checks that the CRM is available, makes sure a CRM party exists for the
' card, and shows the form as a child of its owner. The first data load runs when the form is
' first shown. ReloadCore fetches the file's DataSet and then applies it. FetchFile keeps fileData
' and crmPartyId in step with the Header table.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Net.Http

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmCrmCustomerFile
    Inherits DevExpress.XtraEditors.XtraForm

    Private ReadOnly service As SilaCrmService
    Private ReadOnly cardPartyId As Long
    ''' <summary>
    ''' Starts with the id from OpenForParty. Each FetchFile replaces it with the header's value,
    ''' which is 0 when the header still has no CrmPartyId.
    ''' </summary>
    Private crmPartyId As Long
    Private fileData As DataSet

    Private timelineLoaded As Boolean
    Private messagesLoaded As Boolean
    Private documentsLoaded As Boolean
    Private dealsBound As Boolean
    Private activitiesBound As Boolean
    Private casesBound As Boolean
    Private contactsBound As Boolean
    Private attachmentsBound As Boolean

    Private locationReady As Boolean
    Private firstLoadDone As Boolean

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Keys match regardless of case, so "open" and "OPEN" both find the caption for "Open".
    ''' </summary>
    Private Shared ReadOnly ValueCaptions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"Open", "مفتوحة"},
        {"Done", "تمت"},
        {"Postponed", "مؤجلة"},
        {"Won", "رابحة"},
        {"Lost", "خاسرة"},
        {"New", "جديد"},
        {"InProgress", "جارٍ"},
        {"WaitingCustomer", "بانتظار العميل"},
        {"Solved", "محلول"},
        {"Closed", "مغلق"},
        {"Cancelled", "ملغى"},
        {"Person", "فرد"},
        {"Company", "شركة"},
        {"Unknown", "غير محدد"},
        {"Requested", "طلب التواصل"},
        {"Consented", "موافق"},
        {"Refused", "رفض التواصل"},
        {"True", "نعم"},
        {"False", "لا"},
        {"Normal", "عادية"},
        {"High", "عالية"},
        {"Low", "منخفضة"},
        {"Urgent", "عاجلة"},
        {"WhatsApp", "واتساب"},
        {"Call", "اتصال"},
        {"Email", "بريد"}
    }

    Public Sub New(s As SilaCrmService, partyId As Long)
        InitializeComponent()
        Me.service = s
        Me.cardPartyId = partyId

        ' Access is read only once, so the assign button keeps the visibility it gets here while
        ' the form is open.
        Dim access = service.GetAccess()
        BtnAssign.Visible = access.IsManager OrElse access.CanAssign

        AddHandler Attachments.CountChanged,
            Sub(count As Integer)
                BtnArchive.Text = SilaArchiveLauncher.CaptionWithCount(count)
            End Sub

        ' The first load waits for Shown instead of running in the constructor, so it starts only
        ' after the form is on screen.
        AddHandler Me.Shown,
            Sub()
                RunFirstLoad()
            End Sub

        AddHandler Avatar.Paint, AddressOf PaintAvatar

        VelratoCrmUi.Attach(Me, AddressOf ApplyCardTheme)
    End Sub

    Public Shared Sub OpenForParty(owner As Form, partyId As Long)
        If Not SilaCrmDesktop.Available() Then Exit Sub
        Dim s = SilaCrmDesktop.CreateService()
        s.EnsureReadyForUse()
        Dim crmId = SilaCrmCustomerFileData.EnsureCrmParty(s, partyId)
        ' The initializer sets crmPartyId after the constructor and before Show, so the value is
        ' in place when Shown starts the first load.
        Dim f As New FrmCrmCustomerFile(s, partyId) With {.crmPartyId = crmId}
        VelratoFormPlacement.CenterOnOwner(f, owner, False)
        f.Show(owner)
    End Sub

    Private Function HeaderRow() As DataRow
        If fileData Is Nothing OrElse fileData.Tables("Header").Rows.Count = 0 Then
            Throw New InvalidOperationException("بطاقة العميل غير موجودة")
        End If
        Return fileData.Tables("Header").Rows(0)
    End Function

    Private Function HeaderCrmPartyId() As Long
        Dim r = HeaderRow()
        If Not IsDBNull(r("CrmPartyId")) Then
            Return CLng(r("CrmPartyId"))
        End If
        ' A DBNull CrmPartyId becomes 0 rather than raising an error.
        Return 0
    End Function

    Private Sub ReloadCore()
        FetchFile()
        ApplyFile()
    End Sub

    Private Sub FetchFile()
        Dim ds = SilaCrmCustomerFileData.Load(service, cardPartyId)

        ' If the card's CRM party is missing, it is created and the file is loaded again, once
        ' only.
        If ds.Tables("Header").Rows.Count > 0 AndAlso IsDBNull(ds.Tables("Header").Rows(0)("CrmPartyId")) Then
            SilaCrmCustomerFileData.EnsureCrmParty(service, cardPartyId)
            ds = SilaCrmCustomerFileData.Load(service, cardPartyId)
        End If

        fileData = ds
        ' fileData must be set first because HeaderRow reads from it. An empty Header table keeps
        ' the new DataSet and raises InvalidOperationException.
        crmPartyId = HeaderCrmPartyId()
    End Sub

End Class
