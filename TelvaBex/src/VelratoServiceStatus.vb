' Two DataContract shapes hold status as JSON: one per company database and one for the
' supervisor. Both are plain reference types, so they fit the generic
' VelratoServicePaths.WriteJson and ReadJson helpers.
Imports System.Runtime.Serialization

''' <summary>حالة شركة/قاعدة داخل الجهاز الرئيسي.</summary>
<DataContract>
Public NotInheritable Class VelratoServiceCompanyStatus
    <DataMember> Public Property Database As String = String.Empty
    <DataMember> Public Property State As String = String.Empty
    <DataMember> Public Property Detail As String = String.Empty
    <DataMember> Public Property ProcessId As Integer
    <DataMember> Public Property UpdatedUtc As Date = Date.UtcNow
    <DataMember> Public Property Workers As String = String.Empty
    ''' <summary>
    ''' The date is nullable, so Nothing means no backup time has been recorded, rather than a
    ''' default date.
    ''' </summary>
    <DataMember> Public Property LastBackupUtc As Date?
    <DataMember> Public Property LastBackupState As String = String.Empty
    <DataMember> Public Property LastBackupFile As String = String.Empty
    <DataMember> Public Property SecondCopyState As String = String.Empty
End Class

''' <summary>حالة المشرف الرئيسية (الإصدار ومسار التثبيت والشركات).</summary>
<DataContract>
Public NotInheritable Class VelratoServiceSupervisorStatus
    <DataMember> Public Property Version As String = String.Empty
    <DataMember> Public Property StartedUtc As Date = Date.UtcNow
    <DataMember> Public Property UpdatedUtc As Date = Date.UtcNow
    <DataMember> Public Property State As String = String.Empty
    <DataMember> Public Property InstallRoot As String = String.Empty
    ''' <summary>
    ''' A newly created object starts with an empty array instead of Nothing, but a deserialized
    ''' file without this member still yields Nothing.
    ''' </summary>
    <DataMember> Public Property Companies As String() = New String() {}
    <DataMember> Public Property PowerLine As String = String.Empty
End Class
