Imports System.Collections.Generic
Imports System.Data.SqlClient

''' <summary>
''' These values are the names expected in VelratoImportColumnDefinition.Lookup.
''' </summary>
Public NotInheritable Class VelratoImportLookupKind
    Public Const Account As String = "Account"
    Public Const ParentAccount As String = "ParentAccount"
    Public Const CashAccount As String = "CashAccount"
    Public Const CostCenter As String = "CostCenter"
    Public Const Project As String = "Project"
    Public Const ProjectItem As String = "ProjectItem"
    Public Const Currency As String = "Currency"

    Private Sub New()
    End Sub
End Class

Public NotInheritable Class VelratoImportColumnDefinition
    Public Property FieldName As String
    Public Property Caption As String
    Public Property Aliases As IList(Of String)
    Public Property ColumnType As SilaImportColumnType
    Public Property Required As Boolean
    Public Property Width As Integer
    Public Property SummarySum As Boolean
    Public Property Ignored As Boolean
    Public Property FirstLineOnly As Boolean
    Public Property OptionalGroup As String = ""
    ' اسم نوع المرجع كما في VelratoImportLookupKind. بقيمة "" سلوك الفحص القياسي.
    Public Property Lookup As String = ""

    Public Sub New(fieldName As String, caption As String, columnType As SilaImportColumnType,
                   required As Boolean, ParamArray aliases As String())
        ' A null name or caption becomes an empty string.
        Me.FieldName = If(fieldName, "").Trim()
        Me.Caption = If(caption, "").Trim()
        Me.ColumnType = columnType
        Me.Required = required
        ' The aliases are copied into a new list, and a Nothing array gives an empty list.
        Me.Aliases = New List(Of String)(If(aliases, New String() {}))
        ' Text columns default to a width of 150 and all other types to 100.
        Me.Width = If(columnType = SilaImportColumnType.Text, 150, 100)
    End Sub

    ''' <summary>
    ''' An ignored column uses its field name as the caption and is an optional Text column.
    ''' </summary>
    Public Shared Function IgnoredColumn(fieldName As String, ParamArray aliases As String()) _
        As VelratoImportColumnDefinition
        Return New VelratoImportColumnDefinition(fieldName, fieldName, SilaImportColumnType.Text, False, aliases) _
            With {.Ignored = True}
    End Function
End Class

' سياق النمط المضيف: يحمل حقول المضيف التي تقرأها الموردات ومشروع الإدخال وتحدّدها مورّدات
' العناوين قبل التنفيذ، حتى لا يعتمد النمط على SharedModule ولا على نموذج معيّن عند إدخال البيانات.
Public Class VelratoImportHostContext
    Public Property FormType_Number As Long
    Public Property DocumentType_Sheet As Long
    Public Property TreeID As Long
    Public Property TreeCostID As Long
    Public Property StoreID As Long
    Public Property FromStoreID As Long
    Public Property ToStoreID As Long
    Public Property CurrID As Long
    Public Property CurrSarf As Decimal = 1
    Public Property LblFatoraTitel As String = ""
    Public Property UseStoredParentDetails As Boolean
    Public Property AccountCostCenterLocked As Boolean
    Public Property TreeParentID As Long
    Public Property TreeParentNum As String = ""
    Public Property TreeParentLevel As Long
    Public Property TreeLevel As Long
    Public Property TreeType As String = ""
    Public Property TreeNumberingMode As Long
    Public Property SysCurrID As Long
    Public Property SessionID As Long
    Public Property SaveUser As Long
    Public Property ConnectionString As String = ""
    ' اسم الوحدة الافتراضية بحسب ملف ReadyItemUnit (القيمة الفارغة نصيّاً)
    Public Property DefaultUnitName As String = ""
    Public Property PreferredDateFormat As String = ""
    Public Property HostForm As Object

    Public Property CanCreateItems As Boolean
    Public Property CanCreateAccounts As Boolean
    ''' <summary>
    ''' This stays Nothing unless assigned, so callers must check it before invoking.
    ''' </summary>
    Public Property CanCreateAccountType As Func(Of String, Boolean)

    ''' <summary>
    ''' These start as an empty dictionary, so they are Nothing only if replaced with Nothing.
    ''' </summary>
    Public Property AccountTypeRoots As Dictionary(Of Long, String) =
        New Dictionary(Of Long, String)()

    ' هل النسخة تملك شهادة أرقام التسلسل (سيريال نمبر). عند غيابها لا تُحفظ الأرقام
    Public Property SerialNumbersLicensed As Boolean
End Class
