' Supplies the report designer form with the report to edit, its name, document type and user
' name, plus preview data and save and validate callbacks. It also keeps a layout cache shared by
' every instance of the form, which is always accessed under LayoutCacheLock. On load the form
' needs a report, empties that cache, attaches design data, opens the report in the designer,
' adopts the designer's report instance, and then builds the field guide from the design data.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.UserDesigner

Partial Public Class FrmReportsDesigner
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property Rpt() As DevExpress.XtraReports.UI.XtraReport
        Get
            Return _Rpt
        End Get
        Set(ByVal value As DevExpress.XtraReports.UI.XtraReport)
            _Rpt = value
        End Set
    End Property

    Public Property RptName() As String
        Get
            Return _RptName
        End Get
        Set(ByVal value As String)
            _RptName = value
        End Set
    End Property

    Public Property DocumentType() As Integer
        Get
            Return _DocumentType
        End Get
        Set(ByVal value As Integer)
            _DocumentType = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Friend Property StudioPreviewSource() As DataTable
        Get
            Return _StudioPreviewSource
        End Get
        Set(ByVal value As DataTable)
            _StudioPreviewSource = value
        End Set
    End Property
    Friend Property StudioSaveHandler() As Action(Of DevExpress.XtraReports.UI.XtraReport)
        Get
            Return _StudioSaveHandler
        End Get
        Set(ByVal value As Action(Of DevExpress.XtraReports.UI.XtraReport))
            _StudioSaveHandler = value
        End Set
    End Property
    Friend Property StudioValidateHandler() As Action
        Get
            Return _StudioValidateHandler
        End Get
        Set(ByVal value As Action)
            _StudioValidateHandler = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the key from the server (trimmed, upper-cased), database, integrated-security flag
    ''' and user ID, so password and all other settings are left out. For example, server " srv "
    ''' with report " Sales " and document type 3 gives a key ending in "|SALES|3", with SRV as the
    ''' data source.
    ''' </summary>
    Private Shared Function GetLayoutCacheKey(ByVal reportName As String,
                                                ByVal documentType As Long,
                                                Optional ByVal connectionString As String = Nothing) As String
        ' An explicit connection string wins, else OBJ.SQLconn's string is used, else an empty
        ' string, which yields empty parts.
        Dim resolvedConnectionString As String = If(connectionString,
                                                    If(OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing, String.Empty, OBJ.SQLconn.ConnectionString))
        Dim sourceBuilder As New SqlClient.SqlConnectionStringBuilder(resolvedConnectionString)
        Dim normalizedBuilder As New SqlClient.SqlConnectionStringBuilder() With {
            .DataSource = sourceBuilder.DataSource.Trim().ToUpperInvariant(),
            .InitialCatalog = sourceBuilder.InitialCatalog.Trim(),
            .IntegratedSecurity = sourceBuilder.IntegratedSecurity,
            .UserID = sourceBuilder.UserID.Trim()
        }
        Dim normalizedConnectionString As String = normalizedBuilder.ConnectionString
        ' Invariant culture keeps the document-type text the same on every locale.
        Return normalizedConnectionString & "|" & reportName.Trim().ToUpperInvariant() & "|" & documentType.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns a separate array so changes to one copy do not reach the other, and Nothing passes
    ''' through unchanged.
    ''' </summary>
    Private Shared Function CloneLayoutBytes(ByVal layoutBytes() As Byte) As Byte()
        If layoutBytes Is Nothing Then Return Nothing
        Return CType(layoutBytes.Clone(), Byte())
    End Function

    Public Shared Sub ClearLayoutCache()
        SyncLock LayoutCacheLock
            LayoutCache.Clear()
        End SyncLock
    End Sub

    Private Shared Sub RemoveLayoutCacheEntry(ByVal reportName As String, ByVal documentType As Long)
        ' Blank or Nothing names are skipped, since the key builder trims the name.
        If String.IsNullOrWhiteSpace(reportName) Then
            Return
        End If

        ' The key uses the current OBJ connection, because no connection string is passed.
        Dim cacheKey As String = GetLayoutCacheKey(reportName, documentType)
        SyncLock LayoutCacheLock
            If LayoutCache.ContainsKey(cacheKey) Then
                LayoutCache.Remove(cacheKey)
            End If
        End SyncLock
    End Sub

    Private Sub FrmReportsDesigner_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without a report there is nothing to design, so the form warns and closes.
        If Rpt Is Nothing Then
            XtraMessageBox.Show("لا يوجد تقرير لفتحه.", "Report Designer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Return
        End If

        ' This clears the shared cache for all instances, not just this form.
        ClearLayoutCache()

        ' The design data is attached before the report is opened and is reused for the field
        ' guide.
        Dim designSource = AttachDesignDataSource()
        ReportDesigner1.OpenReport(Rpt)
        Dim activeDesignPanel = ReportDesigner1.ActiveDesignPanel
        If activeDesignPanel IsNot Nothing AndAlso activeDesignPanel.Report IsNot Nothing Then
            ' Rpt is switched to the designer's instance, so later code works on the report being
            ' edited.
            Rpt = activeDesignPanel.Report
        End If

        LoadFieldGuide(designSource)
    End Sub

End Class
