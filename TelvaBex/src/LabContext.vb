''' <summary>
''' Plain data classes for lab work: specimen records, flagged-result previews, template and field
''' definitions, and result drafts with their request pairing. The specimen record works out which
''' code identifies a sample from three sources in a fixed priority, and its daily-code and barcode
''' properties repeat that same test so all three agree. Drafts hold per-field values, units,
''' reference overrides, profiles and reagent lots in dictionaries keyed by field key. A request
''' entry pairs a draft with the medical service context it belongs to.
''' </summary>
Public NotInheritable Class LabSpecimenRecord
    Public Property IDNumber As Long
    Public Property AccessionNo As Long
    Public Property AccessionText As String = ""
    Public Property DailyDate As Date?
    Public Property DailyNo As Integer
    Public Property TubeIndex As Integer
    Public Property InstrumentName As String = ""
    ''' <summary>
    ''' Priority order: a tube code when TubeIndex and FatoraID are both positive and DocumentType
    ''' is not 900001; otherwise a daily code when DailyNo is positive and DailyDate is set;
    ''' otherwise the accession number if positive, else the accession text. For example, TubeIndex
    ''' 2, FatoraID 15 and DocumentType 1 give RequestTubeCodeOf(15, 2) even when a daily number is
    ''' also present.
    ''' </summary>
    Public ReadOnly Property SampleCode As String
        Get
            If TubeIndex > 0 AndAlso FatoraID > 0 AndAlso DocumentType <> 900001L Then
                Return LabResultService.RequestTubeCodeOf(FatoraID, TubeIndex)
            End If
            If DailyNo > 0 AndAlso DailyDate.HasValue Then
                Return LabResultService.DailyCodeOf(DailyDate.Value, DailyNo)
            End If
            Return If(AccessionNo > 0, LabResultService.SampleCodeOf(AccessionNo), LabResultService.SampleCodeFromText(AccessionText))
        End Get
    End Property
    Public ReadOnly Property DailyCode As String
        Get
            ' Uses the same guard as SampleCode, so whenever the tube code wins or daily data is
            ' missing this returns the full sample code. Otherwise it returns only the bare daily
            ' number in invariant culture without the date, e.g. DailyNo 7 gives "7".
            If DailyNo <= 0 OrElse Not DailyDate.HasValue OrElse (TubeIndex > 0 AndAlso FatoraID > 0 AndAlso DocumentType <> 900001L) Then Return SampleCode
            Return DailyNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property
    Public ReadOnly Property BarcodeText As String
        Get
            ' Same guard as DailyCode; only when the daily code is the active identifier is the
            ' barcode built from both the date and the daily number instead of the sample code.
            If DailyNo <= 0 OrElse Not DailyDate.HasValue OrElse (TubeIndex > 0 AndAlso FatoraID > 0 AndAlso DocumentType <> 900001L) Then Return SampleCode
            Return LabResultService.DailyBarcodeOf(DailyDate.Value, DailyNo)
        End Get
    End Property
    Public Property FatoraID As Long
    Public Property DocumentType As Long
    Public Property SickNo As Long
    Public Property EiadaNo As Long
    Public Property SickName As String = ""
    Public Property EiadaName As String = ""
    Public Property SpecimenStatus As String = ""
    Public Property CollectedAt As Date?
    Public Property ReceivedAt As Date?
    Public Property RejectedAt As Date?
    Public Property RejectionReason As String = ""
    Public Property TestNames As String = ""
    Public Property TubeTypeID As Long
    Public Property TubeName As String = ""
End Class

Public NotInheritable Class LabFlagPreview
    Public Property MedicalServiceID As Guid
    Public Property TestName As String = ""
    Public Property FieldKey As String = ""
    Public Property FieldLabel As String = ""
    Public Property ValueText As String = ""
    Public Property UnitLabel As String = ""
    Public Property ExpectedText As String = ""
    Public Property Flag As String = ""
    Public ReadOnly Property IsCritical As Boolean
        Get
            ' Only these two exact, case-sensitive flag values count as critical; "High" and any
            ' other text do not.
            Return Flag = "CriticalHigh" OrElse Flag = "CriticalLow"
        End Get
    End Property
    Public ReadOnly Property FlagText As String
        Get
            ' Any flag besides the three named cases, including an empty string, falls through to
            ' the low label, so unknown flags display as low.
            Select Case Flag
                Case "CriticalHigh" : Return "مرتفع حرج"
                Case "CriticalLow" : Return "منخفض حرج"
                Case "High" : Return "مرتفع"
                Case Else : Return "منخفض"
            End Select
        End Get
    End Property
End Class

Public NotInheritable Class LabFieldDefinition
    Public Property IDNumber As Long
    Public Property FieldKey As String = ""
    Public Property FieldLabel As String = ""
    Public Property FieldKind As String = ""
    Public Property UnitLabel As String = ""
    Public Property DefaultUnitLabel As String = ""
    Public Property GroupName As String = ""
    Public Property DisplayOrder As Integer
    Public Property IsRequired As Boolean
    Public Property ConfigOptions As String = ""
End Class

Public NotInheritable Class LabTemplateDefinition
    Public Property IDNumber As Long
    Public Property TemplateName As String = ""
    Public Property TemplateTitle As String = ""
    Public Property TemplateKind As String = ""
    Public Property IsFallback As Boolean
    ''' <summary>
    ''' The list is created with the object and cannot be replaced, but callers fill it in place.
    ''' </summary>
    Public ReadOnly Property Fields As New List(Of LabFieldDefinition)
End Class

Public NotInheritable Class LabReferenceOverride
    Public Property UnitLabel As String = ""
    Public Property ExpectedText As String = ""
End Class

Public NotInheritable Class LabResultDraft
    Public Property SpecimenID As Long
    Public Property TestDate As Date
    Public Property Method As String = ""
    Public Property NarrativeResult As String = ""
    Public Property CorrectionReason As String = ""
    ''' <summary>
    ''' All keyed collections use ordinal comparison, so field keys are case-sensitive: "HGB" and
    ''' "hgb" are separate entries.
    ''' </summary>
    Public ReadOnly Property Values As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Public ReadOnly Property Units As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Public ReadOnly Property References As New Dictionary(Of String, LabReferenceOverride)(StringComparer.Ordinal)
    Public ReadOnly Property Profiles As New Dictionary(Of String, Long)(StringComparer.Ordinal)
    Public ReadOnly Property ReagentLots As New Dictionary(Of String, Long)(StringComparer.Ordinal)
    ''' <summary>
    ''' Read-only like the dictionaries; callers append ids to the list created with the draft.
    ''' </summary>
    Public ReadOnly Property DeviceResultIds As New List(Of Long)
End Class

Public NotInheritable Class LabResultRequestEntry
    ''' <summary>
    ''' Couples one draft with the service context it is recorded against.
    ''' </summary>
    Public Property Context As MedicalServiceContext
    Public Property Draft As LabResultDraft
End Class
