''' <summary>نوع النسخة الاحتياطية التلقائية.</summary>
Public Enum VelratoBackupKind
    ''' <summary>يومية: واحدة كل يوم، على وقت ثابت.</summary>
    Daily
    ''' <summary>متكررة: كل عدد محدد من الساعات.</summary>
    Interval
End Enum
