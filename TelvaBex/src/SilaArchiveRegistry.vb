''' <summary>
''' Describes the business records that archive files can be attached to, and opens the archive form
''' for one of them. Definitions builds the catalogue: one entry per invoice and receipt kind, keyed
''' by its base type, plus single entries for journals, medical invoices and master data that carry
''' a fixed document type instead. SilaArchiveLauncher opens FrmArchiveRecord modally for a document
''' and counts its live scanned files, optionally narrowed to one source key, so a button caption
''' can show the total. SilaArchivePreviewRequest carries a file name with deferred callbacks for
''' producing a preview.
''' </summary>
Public Class SilaArchiveSourceDefinition
    Public Property Key As String
    Public Property Caption As String
    Public Property Table As String
    Public Property IDColumn As String
    Public Property NameColumn As String
    Public Property Permission As String
    Public Property BaseType As Integer
    Public Property FixedType As Long
    Public Property UsesSheets As Boolean
    Public Property Ambiguous As Boolean
    Public Property Financial As Boolean
    Public Property Custom As Boolean
End Class

Public NotInheritable Class SilaArchiveSourceRegistry
    ''' <summary>
    ''' Fixed document types for party and patient files; Definitions assigns them to those two
    ''' entries.
    ''' </summary>
    Public Const PartyDocumentType As Long = 55555555
    Public Const PatientDocumentType As Long = 55555556

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a fresh list on each call, so a caller may change or reorder it without affecting
    ''' later calls.
    ''' </summary>
    Public Shared Function Definitions() As List(Of SilaArchiveSourceDefinition)
        Dim list As New List(Of SilaArchiveSourceDefinition)
        For Each item In New Dictionary(Of Integer, String()) From {
            {1, {"مبيعات", "BarFatoraPay"}}, {2, {"مشتريات", "BarFatoraShra"}}, {3, {"مردودات مبيعات", "BarFatoraReturnPay"}},
            {4, {"مردودات مشتريات", "BarFatoraReturnShra"}}, {5, {"مبيعات مبدئية", "BarFatoraTempPay"}}, {6, {"مخزون أول المدة", "BarFatoraFirst"}},
            {10, {"مذكرات المخزون", "BarFatoraStore"}}, {13, {"مشتريات مبدئية", "BarFatoraTempShra"}}, {14, {"تصنيع", "BarFatoraEntaj"}},
            {15, {"صرف مواد", "BarFatoraSarf"}}, {16, {"استلام مواد", "BarFatoraEstelam"}}, {17, {"أوامر بيع", "BarFatoraGarmetraPayNo"}},
            {18, {"أوامر شراء", "BarFatoraGarmetraShraNo"}}}
            ' Key 14, for example, gives Key "invoice.14", BaseType 14 and permission
            ' BarFatoraEntaj; every invoice kind reads TblFatora by FatoraID and shows FatoraNo.
            list.Add(New SilaArchiveSourceDefinition With {.Key = "invoice." + item.Key.ToString(), .Caption = item.Value(0), .Permission = item.Value(1),
                .Table = "TblFatora", .IDColumn = "FatoraID", .NameColumn = "FatoraNo", .BaseType = item.Key, .UsesSheets = True, .Financial = True})
        Next

        For Each item In New Dictionary(Of Integer, String()) From {
            {8, {"سندات القبض", "BarEsalQabd"}}, {9, {"سندات الصرف", "BarEsalSarf"}}, {12, {"التحويلات", "BarEsalTahweel"}},
            {19, {"شراء العملات", "BarCurrencyEsalShra"}}, {20, {"بيع العملات", "BarCurrencyEsalPay"}}, {21, {"إيصالات الحجز", "BarWelvezoEsalHajez"}}}
            ' Receipt kinds follow the same pattern on TblEsal, so base type 9 gives Key
            ' "receipt.9".
            list.Add(New SilaArchiveSourceDefinition With {.Key = "receipt." + item.Key.ToString(), .Caption = item.Value(0), .Permission = item.Value(1),
                .Table = "TblEsal", .IDColumn = "EsalID", .NameColumn = "EsalNo", .BaseType = item.Key, .UsesSheets = True, .Financial = True})
        Next
        ' Journals carry BaseType 11 like the invoice and receipt kinds, and use DocumentID as the
        ' displayed name.
        list.Add(New SilaArchiveSourceDefinition With {.Key = "journal", .Caption = "القيود المالية", .Permission = "BarQaidMaly", .Table = "TblQaidNo", .IDColumn = "QaidID", .NameColumn = "DocumentID", .BaseType = 11, .UsesSheets = True, .Financial = True})
        ' Medical invoices are the only entry marked Custom and, unlike the other BaseType
        ' entries, are not Financial; the ID column also serves as the name.
        list.Add(New SilaArchiveSourceDefinition With {.Key = "medical.invoice", .Caption = "الفواتير الطبية", .Permission = "BarHospitalKhedma", .Table = "TblKhedma", .IDColumn = "FatoraID", .NameColumn = "FatoraID", .BaseType = 22, .UsesSheets = True, .Custom = True})
        ' From here on entries use FixedType, leaving BaseType at 0 and UsesSheets off.
        list.Add(New SilaArchiveSourceDefinition With {.Key = "account", .Caption = "الحسابات", .Permission = "BarTree", .Table = "TblTree", .IDColumn = "TreeID", .NameColumn = "TreeName", .FixedType = 7777777, .Financial = True})
        list.Add(New SilaArchiveSourceDefinition With {.Key = "workorder", .Caption = "أوامر العمل", .Permission = "BarGarmetraAmal", .Table = "TblGarmetraAmal", .IDColumn = "GarmetraAmalID", .NameColumn = "GarmetraAmalNo", .FixedType = 7777})
        list.Add(New SilaArchiveSourceDefinition With {.Key = "currency", .Caption = "العملات", .Permission = "BarCurrencySarf", .Table = "TblCurrency", .IDColumn = "CurrID", .NameColumn = "CurrName", .FixedType = 44444444})
        ' Item, room, cost and driver share FixedType 88888888 and are flagged Ambiguous; item and
        ' room also read the same table, so only the key tells them apart.
        list.Add(New SilaArchiveSourceDefinition With {.Key = "item", .Caption = "الأصناف", .Permission = "BarItem", .Table = "TblItem", .IDColumn = "ItemID", .NameColumn = "ItemName", .FixedType = 88888888, .Ambiguous = True})
        list.Add(New SilaArchiveSourceDefinition With {.Key = "room", .Caption = "الغرف", .Permission = "BarRoom", .Table = "TblItem", .IDColumn = "ItemID", .NameColumn = "ItemName", .FixedType = 88888888, .Ambiguous = True})
        list.Add(New SilaArchiveSourceDefinition With {.Key = "cost", .Caption = "مراكز التكلفة", .Permission = "BarTreeCost", .Table = "TblTreeCost", .IDColumn = "TreeCostID", .NameColumn = "TreeCostName", .FixedType = 88888888, .Ambiguous = True})
        list.Add(New SilaArchiveSourceDefinition With {.Key = "driver", .Caption = "السائقون", .Permission = "BarWelvezoDriver", .Table = "TblWelvezoDriver", .IDColumn = "WelvezoDriverID", .NameColumn = "WelvezoDriverName", .FixedType = 88888888, .Ambiguous = True})
        list.Add(New SilaArchiveSourceDefinition With {.Key = "project", .Caption = "المشاريع", .Permission = "BarProject", .Table = "TblProject", .IDColumn = "ProjectID", .NameColumn = "ProjectName", .FixedType = 66666666})
        ' Party files are attached under "party" and read back through their source link, as item files are.
        list.Add(New SilaArchiveSourceDefinition With {.Key = "party", .Caption = "بطاقات العملاء والموردين", .Permission = "BarParty", .Table = "TblParty", .IDColumn = "PartyID", .NameColumn = "PartyName", .FixedType = PartyDocumentType, .Ambiguous = True})
        list.Add(New SilaArchiveSourceDefinition With {.Key = "patient", .Caption = "ملفات المرضى", .Permission = "BarHospitalSick", .Table = "TblSick", .IDColumn = "SickNo", .NameColumn = "SickName", .FixedType = PatientDocumentType})
        Return list
    End Function
End Class

Public NotInheritable Class SilaArchiveLauncher
    Public Const ButtonCaption As String = "إضـافـة مـسـتند"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shows the archive record form modally and disposes it when the dialog closes; the call
    ''' blocks until then.
    ''' </summary>
    Public Shared Sub Open(owner As IWin32Window, documentType As Long, documentId As Long, title As String, Optional sourceKey As String = "", Optional isDocumentDone As Boolean = False, Optional windowTitle As String = Nothing)
        Using form As New FrmArchiveRecord
            form.CheckQRCode = False
            form.TempDocumentID = documentId
            form.TempDocumentType = documentType
            form.IsDocumentDon = isDocumentDone
            form.TempLblTitel = If(title, "")
            ' An empty source key leaves the form's own ArchiveSourceKey untouched.
            If Not String.IsNullOrEmpty(sourceKey) Then form.ArchiveSourceKey = sourceKey
            ' Without a window title, the caption is the button text plus the record title; a
            ' Nothing title is treated as empty both here and in TempLblTitel.
            form.Text = If(String.IsNullOrEmpty(windowTitle), "إضـافـة مـسـتند | " & title, windowTitle)
            If owner Is Nothing Then
                form.ShowDialog()
            Else
                form.ShowDialog(owner)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Counts non-deleted TblScanner rows for the document; with a source key, only files that have
    ''' a matching TblArchiveSourceLink row are counted.
    ''' </summary>
    Public Shared Function Count(documentType As Long, documentId As Long, Optional sourceKey As String = "") As Integer
        ' IDs of 0 or below return 0 without touching the database.
        If documentId <= 0 Then Return 0
        Try
            Using connection As New SqlClient.SqlConnection(TelvaBexModule.OBJ.SQLconn.ConnectionString)
                connection.Open()
                ' ISNULL treats a NULL Del as 0, so rows never marked deleted are counted.
                Dim sql As String = "SELECT COUNT(*) FROM dbo.TblScanner s WHERE s.DocumentID=@id AND s.DocumentType=@type AND ISNULL(s.Del,0)=0"
                If Not String.IsNullOrEmpty(sourceKey) Then sql += " AND EXISTS(SELECT 1 FROM dbo.TblArchiveSourceLink l WHERE l.FileID=s.IDNumber AND l.SourceKey=@key)"
                Using command As New SqlClient.SqlCommand(sql, connection)
                    command.CommandTimeout = 10
                    command.Parameters.AddWithValue("@id", documentId)
                    command.Parameters.AddWithValue("@type", documentType)
                    If Not String.IsNullOrEmpty(sourceKey) Then command.Parameters.AddWithValue("@key", sourceKey)
                    Return Convert.ToInt32(command.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including the 10-second timeout, returns 0, which CaptionWithCount
            ' shows as the bare caption.
            Return 0
        End Try
    End Function

    Public Shared Function CaptionWithCount(n As Integer) As String
        ' n = 3 gives the caption followed by " (3)"; 0 or a negative count gives the plain
        ' caption.
        Return If(n <= 0, ButtonCaption, ButtonCaption & " (" & n.ToString() & ")")
    End Function
End Class

''' <summary>
''' Materialize and AudioCaption are delegates, so their work runs only when a consumer invokes
''' them.
''' </summary>
Public NotInheritable Class SilaArchivePreviewRequest
    Public Property FileName As String
    Public Property Materialize As Func(Of String)
    Public Property AudioCaption As Func(Of String)
    Public Property Caption As String
End Class
