''' <summary>نسخة احتياطية موجودة في مجلد الشركة، مفككة الاسم.</summary>
Public NotInheritable Class VelratoBackupFile
    Public Property FullPath As String
    ''' <summary>
    ''' Holds the name as passed to TryParse, not the sanitized file-name prefix.
    ''' </summary>
    Public Property Database As String
    Public Property Kind As VelratoBackupKind
    ''' <summary>توقيت إنشاء النسخة بالتوقيت المحلي.</summary>
    Public Property StampLocal As Date
End Class
