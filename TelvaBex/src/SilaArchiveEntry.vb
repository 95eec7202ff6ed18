' Holds one archive file's metadata and save outcome, and derives its list text, status and
' grouping section from IDNumber and ErrorText.
Partial Public NotInheritable Class SilaArchiveEntry
    Public Property IDNumber As Long
    Public Property AttemptedID As Long
    Public Property FileName As String
    Public Property FileGroup As String
    Public Property FileType As String
    Public Property SavedAt As Date
    Public Property LegacyImage As Boolean
    Public Property MedicalServiceID As Guid
    Public Property LocalPath As String
    Public Property ErrorText As String = ""
    Public Property QRCode As String = ""
    Public Property TypeIcon As Image
    Public Property ResolvedRevision As Guid
    Public Property RevisionNumber As Long
    Public Property RevisionCaption As String = "الأصل"
    Public Property PrepareContent As Boolean
    Public Property PreparationChosen As Boolean
    Public Property PreparationError As String = ""
    Public ReadOnly Property DisplayText As String
        Get
            ' Comparing a Date to Nothing tests for its default value, so an unset SavedAt shows
            ' the placeholder instead of year 0001.
            Dim [date] As String = If(Me.SavedAt = Nothing, "تاريخ غير مسجل", Me.SavedAt.ToString("yyyy/MM/dd"))
            ' Builds three lines: file name, then group (or placeholder) and date, then Status.
            Return Me.FileName & Environment.NewLine & If(String.IsNullOrWhiteSpace(Me.FileGroup), "بدون مجموعة", Me.FileGroup) & "  •  " & [date] & Environment.NewLine & Me.Status
        End Get
    End Property
    Public ReadOnly Property Status As String
        Get
            ' A positive IDNumber counts as saved even when ErrorText is set; otherwise non-empty
            ' ErrorText means failed.
            Return If(Me.IDNumber > 0, "محفوظ", If(Me.ErrorText.Length > 0, "فشل — " & Me.ErrorText, "جاهز للحفظ"))
        End Get
    End Property
    Public ReadOnly Property Section As String
        Get
            ' Uses only IDNumber, so failed entries share the ready-to-save section.
            Return If(Me.IDNumber > 0, "الأرشيف المحفوظ", "جاهز للحفظ")
        End Get
    End Property
End Class
