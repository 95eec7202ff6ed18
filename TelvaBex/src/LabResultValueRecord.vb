''' <summary>
''' Holds one field of a lab result report. It combines the field's definition (key, label, kind,
''' required flag, options, group and unit), the entered and expected text, per-value approval data,
''' and the instrument, method and reagent lot used. LabResultRecord keeps these in its Values list.
''' </summary>
Public NotInheritable Class LabResultValueRecord
    Public Sub New()
        ' All string properties begin as empty strings, so no string member of a newly built value
        ' is Nothing.
        ApprovedByName = ""
        FieldKey = ""
        FieldLabel = ""
        FieldKind = ""
        ConfigOptions = ""
        GroupName = ""
        UnitLabel = ""
        ValueText = ""
        ExpectedText = ""
        InstrumentName = ""
        MethodName = ""
        ReagentLotName = ""
        ResultFlag = ""
    End Sub

    Public Property IDNumber As Long
    Public Property IsApproved As Boolean
    Public Property ApprovedByName As String
    Public Property ApprovedAt As Date?
    Public Property ApprovalFromUpgrade As Boolean
    Public Property FieldKey As String
    Public Property FieldLabel As String
    Public Property FieldKind As String
    Public Property IsRequired As Boolean
    Public Property ConfigOptions As String
    Public Property GroupName As String
    Public Property UnitLabel As String
    Public Property ValueText As String
    Public Property ExpectedText As String
    Public Property ReferenceIsOverride As Boolean
    Public Property ProfileID As Long
    Public Property ReagentLotID As Long
    Public Property InstrumentName As String
    Public Property MethodName As String
    Public Property ReagentLotName As String
    Public Property ResultFlag As String
    Public Property DisplayOrder As Integer
End Class
