' Provisions laboratory result templates in a hospital database. For each lab item in the primary
' and supplemental bootstrap catalogs, it creates or upgrades a result template with typed fields,
' default units, unit choices and display groups, and links that template to the matching service
' item. It then seeds adult reference ranges. EnsureExisting is the entry point: it checks the
' company type and the schema, returns early when the completion markers already exist, and
' otherwise runs Ensure in one serializable transaction held under an exclusive application lock.
' FieldsFor, UnitChoices, FieldGroup and FieldOptions are pure lookups keyed by the catalog source
' key, and CreatePackagedTemplate and Ensure write their output as rows. Most updates touch only
' rows whose EditUser is null, so a rerun mainly fills gaps.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class LabDefaultCatalogService
    ''' <summary>
    ''' The private constructor stops instances from being created, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' TemplateKey for every LabTemplate, LabUnits and LabReferences row in TblHospitalTemplateMap.
    ''' EnsureExisting counts mapped templates under this key, so changing it makes every lab item
    ''' look unmapped and creates a fresh set of templates.
    ''' </summary>
    Public Const PackageKey As String = "LabDefaults2026-09"
    ''' <summary>
    ''' SourceKey of the LabUnits marker row that Ensure writes after the template loop. A new value
    ''' fails the fast-path check in EnsureExisting, which reruns Ensure and then inserts a second
    ''' marker under the new key.
    ''' </summary>
    Private Const UnitPackageKey As String = "UnitOptions2026-09g"
    ''' <summary>
    ''' SourceKey of the LabReferences marker row. Ensure writes it last, after all reference
    ''' seeding, so its presence means the whole seeding sequence has committed once under this
    ''' value.
    ''' </summary>
    Private Const ReferencePackageKey As String = "References2026-09j"

    ''' <summary>
    ''' One field definition for a template. Kind holds the stored FieldKind: Numeric (the default
    ''' in F), Qualitative, LabelText, Narrative or DateText. Kind also decides whether FieldOptions
    ''' returns a fixed answer list or unit choices.
    ''' </summary>
    Private NotInheritable Class FieldSpec
        Public ReadOnly Key As String
        Public ReadOnly Caption As String
        Public ReadOnly Kind As String
        Public Sub New(ByVal keyValue As String, ByVal captionValue As String, ByVal kindValue As String)
            Key = keyValue
            Caption = captionValue
            Kind = kindValue
        End Sub
    End Class

    ''' <summary>
    ''' Short factory that keeps the long catalog tables in FieldsFor readable. When kind is
    ''' omitted, the field is Numeric.
    ''' </summary>
    Private Shared Function F(ByVal key As String, ByVal caption As String, Optional ByVal kind As String = "Numeric") As FieldSpec
        Return New FieldSpec(key, caption, kind)
    End Function

    ''' <summary>
    ''' Builds the CBC field list. The order is significant: CreatePackagedTemplate and the CBC
    ''' upgrade in Ensure both use index + 1 as DisplayOrder, so WBC is 1 and PCT is 14. With the
    ''' differential, 12 more fields follow, the absolute counts first (15–20) and then the
    ''' percentages (21–26).
    ''' </summary>
    Private Shared Function CbcFields(ByVal withDifferential As Boolean) As FieldSpec()
        Dim fields As New List(Of FieldSpec) From {
            F("WBC", "WBC"), F("RBC", "RBC"), F("HGB", "Hemoglobin"), F("HCT", "Hematocrit"),
            F("MCV", "MCV"), F("MCH", "MCH"), F("MCHC", "MCHC"), F("PLT", "Platelets"),
            F("RDW_SD", "RDW-SD"), F("RDW", "RDW-CV"), F("PDW_SD", "PDW-SD"), F("MPV", "MPV"),
            F("P_LCR", "P-LCR"), F("PCT", "Plateletcrit")
        }
        ' Only the lab-r0317 source asks for the differential (see FieldsFor), so lab-r0009
        ' templates get the 14 base fields only.
        If withDifferential Then
            fields.AddRange({
                F("NEUT_ABS", "Neutrophils absolute"), F("LYMPH_ABS", "Lymphocytes absolute"),
                F("MONO_ABS", "Monocytes absolute"), F("EOS_ABS", "Eosinophils absolute"),
                F("BASO_ABS", "Basophils absolute"), F("IG_ABS", "Immature granulocytes absolute"),
                F("NEUT", "Neutrophils"), F("LYMPH", "Lymphocytes"), F("MONO", "Monocytes"),
                F("EOS", "Eosinophils"), F("BASO", "Basophils"), F("IG", "Immature granulocytes")
            })
        End If
        Return fields.ToArray()
    End Function

    ''' <summary>
    ''' Returns a display group name only for the two CBC sources; every other source gets an empty
    ''' group. For CBC, any key not in the first two lists falls to "WBC Differential", which
    ''' includes all 12 differential keys and any unexpected key.
    ''' </summary>
    Private Shared Function FieldGroup(ByVal sourceKey As String, ByVal fieldKey As String) As String
        If sourceKey <> "lab-r0009-v0-lab" AndAlso sourceKey <> "lab-r0317-v0-lab" Then Return String.Empty
        Select Case fieldKey
            Case "WBC", "RBC", "HGB", "HCT", "MCV", "MCH", "MCHC", "PLT" : Return "CBC Parameters"
            Case "RDW_SD", "RDW", "PDW_SD", "MPV", "P_LCR", "PCT" : Return "Analytical Parameters"
            Case Else : Return "WBC Differential"
        End Select
    End Function

    ''' <summary>
    ''' Returns a pipe-separated list of unit choices, with the default unit first. An entry for
    ''' this source and field in LabReviewedReferenceCatalog overrides the whole table. VB Select
    ''' Case does not fall through, so a source that matches but whose inner Select finds no field
    ''' returns the empty string at the end. For example, ("lab-r0010-v0-lab", "APTT") returns "".
    ''' </summary>
    Private Shared Function UnitChoices(ByVal sourceKey As String, ByVal fieldKey As String) As String
        Dim reviewed = LabReviewedReferenceCatalog.Find(sourceKey, fieldKey)
        If reviewed IsNot Nothing Then Return reviewed.UnitOptions
        Select Case sourceKey
            Case "lab-r0317-v0-lab", "lab-r0009-v0-lab"
                Select Case fieldKey
                    ' Count-type CBC values offer the conventional unit first and the SI unit
                    ' second. DefaultUnit takes "10^3/uL" here.
                    Case "WBC", "PLT" : Return "10^3/uL|10^9/L"
                    Case "RBC" : Return "10^6/uL|10^12/L"
                    Case "HGB", "MCHC" : Return "g/dL|g/L"
                    Case "HCT", "RDW", "P_LCR", "PCT" : Return "%"
                    Case "MCV", "RDW_SD", "PDW_SD", "MPV" : Return "fL"
                    Case "MCH" : Return "pg"
                    ' Differential percentages offer only "%". Ensure separately rewrites older
                    ' stored option lists for these keys that mixed percent and count units.
                    Case "NEUT", "LYMPH", "MONO", "EOS", "BASO", "IG" : Return "%"
                    Case "NEUT_ABS", "LYMPH_ABS", "MONO_ABS", "EOS_ABS", "BASO_ABS", "IG_ABS" : Return "10^3/uL|10^9/L"
                End Select
            Case "lab-r0010-v0-lab"
                Select Case fieldKey
                    Case "PT" : Return "s"
                    ' "1" is the unit entry for dimensionless results such as INR, pH and specific
                    ' gravity.
                    Case "INR" : Return "1"
                End Select
            Case "lab-r0011-v0-lab" : Return "s"
            Case "lab-r0068-v0-lab", "lab-r0070-v0-lab" : Return "mcg/dL|umol/L"
            Case "lab-r0071-v0-lab" : Return "mcg/L|ng/mL"
            Case "lab-r0074-v0-lab" : Return "U/L"
            Case "lab-r0077-v0-lab" : Return "U/L"
            Case "lab-r0013-v0-lab" : Return "g/dL|g/L"
            Case "lab-r0042-v0-lab" : Return "mmol/L"
            Case "lab-r0072-v0-lab" : Return "mmol/L"
            Case "lab-r0089-v0-lab" : Return "g/dL|g/L"
            Case "lab-r0020-v0-lab" : Return "mg/dL|umol/L"
            Case "lab-r0045-v0-lab" : Return "mg/dL|umol/L"
            Case "lab-r0060-v0-lab", "lab-r0061-v0-lab" : Return "U/L"
            Case "lab-r0219-v0-lab" : Return "mg/dL|mmol/L"
            Case "lab-r0075-v0-lab"
                Select Case fieldKey
                    Case "ALT", "AST", "ALP", "GGT" : Return "U/L"
                    Case "BILIT", "BILID" : Return "mg/dL|umol/L"
                    Case "ALBUMIN", "PROTEIN" : Return "g/dL|g/L"
                End Select
            Case "lab-r0330-v0-lab"
                Select Case fieldKey
                    Case "UREA" : Return "mg/dL|mmol/L"
                    Case "CREAT" : Return "mg/dL|umol/L"
                    Case "SODIUM", "POTASSIUM", "CHLORIDE" : Return "mmol/L|mEq/L"
                End Select
            Case "lab-r0264-v0-lab", "lab-r0325-v0-lab"
                ' For the two urinalysis sources, only SG and PH have a unit. The remaining
                ' urinalysis fields get an empty string, and FieldOptions gives the qualitative
                ' ones their answer list.
                If fieldKey = "SG" OrElse fieldKey = "PH" Then Return "1"
            Case "lab-r0080-v0-lab"
                Select Case fieldKey
                    Case "VOLUME" : Return "mL"
                    Case "PH" : Return "1"
                    Case "CONCENTRATION" : Return "10^6/mL"
                    Case "MOTILITY", "MORPHOLOGY" : Return "%"
                End Select
            Case "lab-r0150-v0-lab", "lab-r0301-v0-lab"
                Select Case fieldKey
                    Case "PH" : Return "1"
                    Case "PCO2", "PO2" : Return "mmHg|kPa"
                    Case "HCO3", "BE" : Return "mmol/L"
                    Case "SO2" : Return "%"
                End Select
            Case "lab-r0004-v0-lab", "lab-r0005-v0-lab", "lab-ogtt" : Return "mg/dL|mmol/L"
            Case "lab-r0006-v0-lab", "lab-r0007-v0-lab" : Return "mg/dL|mmol/L"
            Case "lab-r0012-v0-lab", "lab-r0054-v0-lab", "lab-r0333-v0-lab" : Return "mg/g|mg/mmol"
            Case "lab-r0021-v0-lab", "lab-r0022-v0-lab" : Return "mg/dL|umol/L"
            Case "lab-r0035-v0-lab" : Return "mmol/L|mEq/L"
            Case "lab-r0047-v0-lab" : Return "mL/min"
            Case "lab-r0095-v0-lab" : Return "mg/dL|umol/L"
            Case "lab-r0096-v0-lab" : Return "mg/24h|g/24h"
            Case "lab-r0123-v0-lab", "lab-r0124-v0-lab" : Return "ng/mL"
            Case "lab-r0131-v0-lab"
                Select Case fieldKey
                    Case "TSH" : Return "mIU/L|uIU/mL"
                    Case "FT4" : Return "pmol/L|ng/dL"
                    Case "FT3" : Return "pmol/L|pg/mL"
                End Select
            Case "lab-r0173-v0-lab" : Return "ng/mL|nmol/L"
            Case "lab-r0249-v0-lab" : Return "mm/h"
            Case "lab-r0318-v0-lab" : Return "1"
            Case "lab-r0331-v0-lab" : Return "mg/dL"
            Case "lab-r0008-v0-lab", "lab-r0313-v0-lab" : Return "%|mmol/mol"
            Case "lab-r0038-v0-lab", "lab-r0039-v0-lab", "lab-r0040-v0-lab", "lab-r0094-v0-lab" : Return "mg/dL|mmol/L"
            Case "lab-r0104-v0-lab", "lab-r0332-v0-lab" : Return "mIU/mL|IU/L"
            Case "lab-r0032-v0-lab", "lab-r0033-v0-lab", "lab-r0034-v0-lab" : Return "mmol/L|mEq/L"
            Case "lab-r0031-v0-lab", "lab-r0078-v0-lab", "lab-r0082-v0-lab", "lab-r0091-v0-lab" : Return "mg/dL|mmol/L"
            Case "lab-r0014-v0-lab", "lab-r0015-v0-lab", "lab-r0059-v0-lab", "lab-r0062-v0-lab", "lab-r0073-v0-lab" : Return "U/L"
            Case "lab-r0128-v0-lab", "lab-r0134-v0-lab" : Return "mIU/L|uIU/mL"
            Case "lab-r0130-v0-lab" : Return "pmol/L|ng/dL"
            ' The three 24-hour urine sources share a two-field layout from FieldsFor. VOLUME is
            ' always mL/24h, and the VALUE field is g/24h for urea and mg/24h for the other two.
            Case "lab-urine-calcium-24h", "lab-urine-uric-acid-24h", "lab-urine-urea-24h"
                If fieldKey = "VOLUME" Then
                    Return "mL/24h"
                End If
                If sourceKey = "lab-urine-urea-24h" Then Return "g/24h"
                Return "mg/24h"
        End Select
        Return String.Empty
    End Function

    ''' <summary>
    ''' The default unit is the first entry in the choice list. For example, "mg/dL|umol/L" gives
    ''' "mg/dL", a single "%" gives "%", and an empty list gives an empty unit instead of Split
    ''' returning one empty element.
    ''' </summary>
    Private Shared Function DefaultUnit(ByVal sourceKey As String, ByVal fieldKey As String) As String
        Dim choices = UnitChoices(sourceKey, fieldKey)
        If choices.Length = 0 Then Return String.Empty
        Return choices.Split("|"c)(0)
    End Function

    ''' <summary>
    ''' Gives the ConfigOptions value for a field. Qualitative fields get a fixed answer list, with
    ''' a separate list for a field keyed SUSCEPTIBILITY. Every other kind gets the unit choices,
    ''' which may be empty.
    ''' </summary>
    Private Shared Function FieldOptions(ByVal sourceKey As String, ByVal field As FieldSpec) As String
        If field.Kind = "Qualitative" Then
            If field.Key = "SUSCEPTIBILITY" Then Return "Susceptible|Intermediate|Resistant"
            Return "Negative|Positive|Indeterminate"
        End If
        Return UnitChoices(sourceKey, field.Key)
    End Function

    ''' <summary>
    ''' Chooses the field layout for a catalog source key. A reviewed catalog entry for the VALUE
    ''' field wins over every case below and gives one Numeric VALUE field with the reviewed
    ''' caption. Keys not listed fall to one Narrative RESULT field captioned with the trimmed
    ''' English name, or "Result" when that name is blank. Ensure treats this single-Narrative shape
    ''' as the generic layout that may later be upgraded.
    ''' </summary>
    Private Shared Function FieldsFor(ByVal sourceKey As String, ByVal englishName As String) As FieldSpec()
        Dim reviewedValue = LabReviewedReferenceCatalog.Find(sourceKey, "VALUE")
        If reviewedValue IsNot Nothing Then
            Return {F("VALUE", reviewedValue.Caption)}
        End If

        Select Case sourceKey
            ' Both CBC sources share CbcFields, but only lab-r0317 gets the differential: 26
            ' fields against 14.
            Case "lab-r0317-v0-lab", "lab-r0009-v0-lab" : Return CbcFields(sourceKey = "lab-r0317-v0-lab")
            Case "lab-r0010-v0-lab" : Return {F("PT", "Prothrombin time"), F("INR", "INR")}
            Case "lab-r0035-v0-lab" : Return {F("SODIUM", "Urine sodium"), F("POTASSIUM", "Urine potassium"), F("CHLORIDE", "Urine chloride")}
            Case "lab-r0131-v0-lab" : Return {F("TSH", "TSH"), F("FT4", "Free T4"), F("FT3", "Free T3")}
            Case "lab-r0321-v0-lab" : Return {F("RBC", "Fluid RBC", "LabelText"), F("WBC", "Fluid WBC", "LabelText")}
            Case "lab-r0104-v0-lab", "lab-r0332-v0-lab" : Return {F("VALUE", englishName.Trim())}
            ' The ferritin source uses a fixed caption instead of the catalog name. Ensure relies
            ' on this caption when it corrects the label of older ferritin templates.
            Case "lab-r0071-v0-lab" : Return {F("VALUE", "Ferritin")}
            Case "lab-r0042-v0-lab", "lab-r0068-v0-lab", "lab-r0070-v0-lab", "lab-r0072-v0-lab", "lab-r0074-v0-lab", "lab-r0077-v0-lab", "lab-r0089-v0-lab" : Return {F("VALUE", englishName.Trim())}
            Case "lab-r0031-v0-lab", "lab-r0032-v0-lab", "lab-r0033-v0-lab", "lab-r0034-v0-lab", "lab-r0078-v0-lab", "lab-r0082-v0-lab", "lab-r0091-v0-lab", "lab-r0128-v0-lab", "lab-r0130-v0-lab", "lab-r0134-v0-lab", "lab-r0014-v0-lab", "lab-r0015-v0-lab", "lab-r0059-v0-lab", "lab-r0062-v0-lab", "lab-r0073-v0-lab" : Return {F("VALUE", englishName.Trim())}
            Case "lab-r0075-v0-lab" : Return {F("ALT", "ALT"), F("AST", "AST"), F("ALP", "Alkaline phosphatase"), F("GGT", "GGT"), F("BILIT", "Total bilirubin"), F("BILID", "Direct bilirubin"), F("ALBUMIN", "Albumin"), F("PROTEIN", "Total protein")}
            Case "lab-r0330-v0-lab" : Return {F("UREA", "Urea"), F("CREAT", "Creatinine"), F("SODIUM", "Sodium"), F("POTASSIUM", "Potassium"), F("CHLORIDE", "Chloride")}
            Case "lab-r0264-v0-lab", "lab-r0325-v0-lab" : Return {F("COLOR", "Color", "LabelText"), F("APPEAR", "Appearance", "LabelText"), F("SG", "Specific gravity"), F("PH", "pH"), F("PROTEIN", "Protein", "Qualitative"), F("GLUCOSE", "Glucose", "Qualitative"), F("KETONES", "Ketones", "Qualitative"), F("BLOOD", "Blood", "Qualitative"), F("NITRITE", "Nitrite", "Qualitative"), F("LEUK", "Leukocyte esterase", "Qualitative"), F("RBC", "RBC", "LabelText"), F("WBC", "WBC", "LabelText"), F("EPITH", "Epithelial cells", "LabelText"), F("BACT", "Bacteria", "LabelText"), F("CASTS", "Casts", "LabelText")}
            Case "lab-r0232-v0-lab" : Return {F("COLOR", "Color", "LabelText"), F("CONSIST", "Consistency", "LabelText"), F("MUCUS", "Mucus", "LabelText"), F("RBC", "RBC", "LabelText"), F("WBC", "WBC", "LabelText"), F("OVA", "Ova / parasites", "LabelText"), F("CYSTS", "Cysts", "LabelText"), F("OTHER", "Other findings", "Narrative")}
            Case "lab-r0080-v0-lab" : Return {F("VOLUME", "Volume"), F("APPEARANCE", "Appearance", "LabelText"), F("PH", "pH"), F("CONCENTRATION", "Sperm concentration"), F("MOTILITY", "Total motility"), F("MORPHOLOGY", "Normal morphology"), F("COMMENTS", "Comments", "Narrative")}
            Case "lab-r0150-v0-lab", "lab-r0301-v0-lab" : Return {F("PH", "pH"), F("PCO2", "pCO2"), F("PO2", "pO2"), F("HCO3", "Bicarbonate"), F("BE", "Base excess"), F("SO2", "Oxygen saturation")}
            Case "lab-r0003-v0-lab" : Return {F("ABO", "ABO group", "LabelText"), F("RH", "Rh(D)", "LabelText")}
            Case "lab-r0151-v0-lab" : Return {F("UNIT", "Blood unit number", "LabelText"), F("GROUP", "Blood group", "LabelText"), F("RH", "Rh(D)", "LabelText"), F("EXPIRY", "Unit expiry date", "DateText"), F("SCREEN", "Viral screening result", "LabelText"), F("METHOD", "Screening method", "LabelText"), F("VDRL", "VDRL result", "LabelText"), F("CROSSMATCH", "Crossmatch result", "LabelText"), F("TEMPERATURE", "Crossmatch temperature", "LabelText"), F("TESTDATE", "Date of test", "DateText")}
            Case "lab-r0004-v0-lab", "lab-r0005-v0-lab", "lab-r0008-v0-lab", "lab-r0011-v0-lab", "lab-r0013-v0-lab", "lab-r0020-v0-lab", "lab-r0038-v0-lab", "lab-r0039-v0-lab", "lab-r0040-v0-lab", "lab-r0045-v0-lab", "lab-r0060-v0-lab", "lab-r0061-v0-lab", "lab-r0094-v0-lab", "lab-r0219-v0-lab", "lab-r0313-v0-lab" : Return {F("VALUE", englishName.Trim())}
            Case "lab-r0201-v0-lab", "lab-r0202-v0-lab", "lab-r0209-v0-lab" : Return {F("RESULT", englishName.Trim(), "Qualitative")}
            Case "lab-r0200-v0-lab", "lab-r0205-v0-lab", "lab-r0206-v0-lab", "lab-r0207-v0-lab", "lab-r0240-v0-lab", "lab-r0241-v0-lab", "lab-r0242-v0-lab", "lab-r0243-v0-lab", "lab-r0246-v0-lab", "lab-r0257-v0-lab", "lab-r0258-v0-lab", "lab-r0262-v0-lab", "lab-r0263-v0-lab", "lab-r0314-v0-lab" : Return {F("RESULT", englishName.Trim(), "Qualitative")}
            Case "lab-r0228-v0-lab", "lab-r0229-v0-lab", "lab-r0256-v0-lab", "lab-r0306-v0-lab" : Return {F("SPECIMEN", "Specimen", "LabelText"), F("MICROSCOPY", "Microscopy findings", "Narrative"), F("INTERPRETATION", "Interpretation", "Narrative")}
            Case "lab-r0012-v0-lab", "lab-r0054-v0-lab", "lab-r0333-v0-lab", "lab-r0006-v0-lab", "lab-r0007-v0-lab", "lab-r0021-v0-lab", "lab-r0022-v0-lab", "lab-r0047-v0-lab", "lab-r0095-v0-lab", "lab-r0096-v0-lab", "lab-r0123-v0-lab", "lab-r0124-v0-lab", "lab-r0173-v0-lab", "lab-r0249-v0-lab", "lab-r0318-v0-lab", "lab-r0331-v0-lab" : Return {F("VALUE", englishName.Trim())}
            ' Two Numeric fields: VOLUME and VALUE. TemplateKind therefore classes these sources
            ' as Panel.
            Case "lab-urine-calcium-24h", "lab-urine-uric-acid-24h", "lab-urine-urea-24h" : Return {F("VOLUME", "24-hour urine volume"), F("VALUE", englishName.Trim())}
            Case "lab-r0225-v0-lab", "lab-r0226-v0-lab", "lab-r0227-v0-lab", "lab-r0230-v0-lab", "lab-r0233-v0-lab", "lab-r0239-v0-lab", "lab-r0255-v0-lab", "lab-r0268-v0-lab", "lab-r0269-v0-lab", "lab-r0294-v0-lab", "lab-r0298-v0-lab", "lab-r0304-v0-lab", "lab-r0319-v0-lab", "lab-r0323-v0-lab", "lab-r0324-v0-lab", "lab-r0327-v0-lab", "lab-r0079-v0-lab", "lab-r0231-v0-lab", "lab-r0234-v0-lab", "lab-r0235-v0-lab", "lab-r0236-v0-lab", "lab-r0237-v0-lab", "lab-r0238-v0-lab", "lab-r0278-v0-lab", "lab-r0293-v0-lab" : Return {F("SPECIMEN", "Specimen", "LabelText"), F("GROWTH", "Culture findings", "Narrative"), F("ORGANISM", "Organism identification", "LabelText"), F("SENS", "Susceptibility / method", "Narrative")}
            Case "lab-ogtt" : Return {F("FASTING", "Fasting glucose"), F("POST1H", "1-hour glucose"), F("POST2H", "2-hour glucose")}
            Case "path-fnac", "path-body-fluid-cytology", "path-polypectomy-histopathology", "path-curettage-histopathology", "path-frozen-section", "path-ihc-single-marker", "path-ihc-panel", "path-ihc-profile", "lab-csf-cytology", "lab-r0026-v0-lab", "lab-r0267-v0-lab", "lab-r0270-v0-lab", "lab-r0271-v0-lab", "lab-r0279-v0-lab", "lab-r0289-v0-lab", "lab-r0290-v0-lab", "lab-r0291-v0-lab", "lab-r0296-v0-lab", "lab-r0295-v0-lab" : Return {F("SPECIMEN", "Specimen", "LabelText"), F("FINDINGS", "Findings", "Narrative"), F("CONCLUSION", "Conclusion", "Narrative")}
            Case "lab-r0112-v0-lab", "lab-r0113-v0-lab", "lab-r0114-v0-lab", "lab-r0211-v0-lab", "lab-r0251-v0-lab", "lab-r0254-v0-lab", "lab-r0305-v0-lab", "lab-r0320-v0-lab", "lab-r0322-v0-lab", "lab-infectious-mononucleosis", "lab-tpha", "lab-chlamydia-trachomatis" : Return {F("RESULT", englishName.Trim(), "Qualitative")}
        End Select
        Return {F("RESULT", If(String.IsNullOrWhiteSpace(englishName), "Result", englishName.Trim()), "Narrative")}
    End Function

    ''' <summary>
    ''' Named sources are checked before the field count, so a urinalysis template stays UrineStool
    ''' even though it has 15 fields. Otherwise, more than one field gives Panel. For example, OGTT
    ''' with 3 fields is Panel and any single VALUE or RESULT template is SingleField.
    ''' </summary>
    Private Shared Function TemplateKind(ByVal sourceKey As String, ByVal fields As FieldSpec()) As String
        If sourceKey = "lab-r0151-v0-lab" Then Return "BloodTransfusion"
        If sourceKey = "lab-r0264-v0-lab" OrElse sourceKey = "lab-r0325-v0-lab" OrElse sourceKey = "lab-r0232-v0-lab" Then Return "UrineStool"
        If fields.Length > 1 Then Return "Panel"
        Return "SingleField"
    End Function

    ''' <summary>
    ''' Runs one command on the caller's connection, with a 60-second timeout, and returns the first
    ''' column of the first row. tx may be Nothing when the call is outside a transaction. Many
    ''' statements sent through here end with SELECT 1 or OUTPUT only so they have a scalar to
    ''' return.
    ''' </summary>
    Private Shared Function Scalar(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal ParamArray parameters As SqlParameter()) As Object
        Using command As New SqlCommand(sql, connection, tx)
            command.CommandTimeout = 60
            command.Parameters.AddRange(parameters)
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Builds a typed parameter. A size of 0 leaves the provider default. Callers pass -1 for
    ''' NVarChar(max) option lists, and lengths such as 200 match the column widths used in the SQL
    ''' text.
    ''' </summary>
    Private Shared Function P(ByVal name As String, ByVal type As SqlDbType, ByVal value As Object, Optional ByVal size As Integer = 0) As SqlParameter
        Dim parameter As New SqlParameter(name, type)
        If size <> 0 Then parameter.Size = size
        parameter.Value = value
        Return parameter
    End Function

    ''' <summary>
    ''' Reads SystemType from the first settings row with a zero or null ProgGroupNo, ordered by
    ''' IDNumber, and returns True only when it equals 6. No row or a NULL value gives False.
    ''' </summary>
    Public Shared Function IsMedicalCompany(ByVal connectionString As String) As Boolean
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Dim systemTypeValue As Object = Scalar(connection, Nothing, "SELECT TOP(1) ISNULL(SystemType,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
                If systemTypeValue Is Nothing OrElse Convert.IsDBNull(systemTypeValue) Then Return False
                Return Convert.ToInt32(systemTypeValue, CultureInfo.InvariantCulture) = 6
            End Using
        Catch ex As Exception
            ' Any failure, such as a bad connection string or a missing table, is written to the
            ' trace log and treated as non-medical, so the caller skips laboratory setup instead
            ' of failing.
            Trace.TraceWarning("Medical activity check skipped laboratory setup: " & ex.GetType().FullName & ": " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Entry point that runs Ensure only when needed. The checks run in order: company type,
    ''' laboratory schema readiness (throws MedicalSchemaNotReadyException), presence of the
    ''' template map table (throws InvalidOperationException), the readiness flag of the primary
    ''' catalog, and the completion markers. Only then does it open the locked transaction.
    ''' </summary>
    Public Shared Sub EnsureExisting(ByVal connectionString As String, ByVal userId As Long)
        If Not IsMedicalCompany(connectionString) Then Return
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim schemaState = MedicalSchemaReadinessService.InspectLaboratoryCached(connection)
            If Not schemaState.IsReady Then
                Throw New MedicalSchemaNotReadyException(schemaState)
            End If
            If Convert.ToInt32(Scalar(connection, Nothing, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblHospitalTemplateMap',N'U') IS NOT NULL THEN 1 ELSE 0 END"), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("قاعدة المستشفى تحتاج تحديث جداول دليل الخدمات قبل تجهيز قوالب المختبر.")
            ' The state table is optional. When it has a live Hospital2026 row whose CatalogReady
            ' is false, lab setup is deferred by returning silently. A missing row or a NULL flag
            ' lets setup continue.
            If Convert.ToInt32(Scalar(connection, Nothing, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblHospitalTemplateState',N'U') IS NOT NULL THEN 1 ELSE 0 END"), CultureInfo.InvariantCulture) = 1 Then
                Dim readyValue = Scalar(connection, Nothing, "SELECT CatalogReady FROM dbo.TblHospitalTemplateState WHERE TemplateKey=@source AND ISNULL(Del,0)=0", P("@source", SqlDbType.NVarChar, "Hospital2026", 80))
                If readyValue IsNot Nothing AndAlso readyValue IsNot DBNull.Value AndAlso Not Convert.ToBoolean(readyValue, CultureInfo.InvariantCulture) Then
                    Return
                End If
            End If
            ' Fast path: returns without locking when exactly 351 live LabTemplate map rows exist
            ' under PackageKey and both the LabUnits and LabReferences markers are present. Any
            ' other count, higher or lower, falls through and reruns Ensure. This check runs
            ' outside the transaction, and the work below repeats its own existence checks under
            ' the lock.
            If Convert.ToInt32(Scalar(connection, Nothing, "SELECT CASE WHEN (SELECT COUNT(*) FROM dbo.TblHospitalTemplateMap WHERE TemplateKey=@package AND EntityType=N'LabTemplate' AND ISNULL(Del,0)=0)=351 AND EXISTS(SELECT 1 FROM dbo.TblHospitalTemplateMap WHERE TemplateKey=@package AND EntityType=N'LabUnits' AND SourceKey=@units AND ISNULL(Del,0)=0) AND EXISTS(SELECT 1 FROM dbo.TblHospitalTemplateMap WHERE TemplateKey=@package AND EntityType=N'LabReferences' AND SourceKey=@refs AND ISNULL(Del,0)=0) THEN 1 ELSE 0 END", P("@package", SqlDbType.NVarChar, PackageKey, 80), P("@units", SqlDbType.NVarChar, UnitPackageKey, 200), P("@refs", SqlDbType.NVarChar, ReferencePackageKey, 200)), CultureInfo.InvariantCulture) = 1 Then Return
            ' XACT_ABORT ON makes SQL Server roll back the whole transaction on a runtime error
            ' inside any batch, so a half-finished statement cannot leave partial rows that a
            ' later statement would commit.
            Using abort As New SqlCommand("SET XACT_ABORT ON", connection)
                abort.ExecuteNonQuery()
            End Using
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' The application lock is owned by the transaction and is released at commit
                    ' or rollback. It serializes concurrent bootstraps across connections.
                    ' sp_getapplock returns a negative code on timeout or failure, which after 30
                    ' seconds becomes a TimeoutException, and the Catch below rolls back.
                    If Convert.ToInt32(Scalar(connection, tx, "DECLARE @result int; EXEC @result=sys.sp_getapplock @Resource=N'Velrato:HospitalBootstrap',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=30000; SELECT @result"), CultureInfo.InvariantCulture) < 0 Then Throw New TimeoutException("تعذر حجز تجهيز المختبر حالياً؛ أعد المحاولة لاحقاً.")
                    Ensure(connection, tx, userId, HospitalBootstrapService.LoadTemplate(), HospitalBootstrapService.LoadSupplementalTemplate())
                    tx.Commit()
                Catch
                    Try
                        tx.Rollback()
                    Catch ex As InvalidOperationException
                    Catch ex As SqlException
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Detects a template still in its generic single-Narrative form. It requires an unedited, live
    ''' template with exactly one live field, which must be RESULT, Narrative, labeled with the
    ''' trimmed English name, with an empty unit and empty options, unedited, and with no live
    ''' reference range. Any user change makes this False, and Ensure then leaves that template
    ''' alone.
    ''' </summary>
    Private Shared Function IsUntouchedGeneric(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal templateId As Long, ByVal englishName As String) As Boolean
        Return Convert.ToInt32(Scalar(connection, tx, "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabResultTemplate t JOIN dbo.TblLabResultTemplateField f ON f.TemplateID=t.IDNumber WHERE t.IDNumber=@template AND t.EditUser IS NULL AND ISNULL(t.Del,0)=0 AND f.FieldKey=N'RESULT' AND f.FieldKind=N'Narrative' AND f.FieldLabel=@label AND ISNULL(f.UnitLabel,N'')=N'' AND ISNULL(f.ConfigOptions,N'')=N'' AND f.EditUser IS NULL AND ISNULL(f.Del,0)=0 AND (SELECT COUNT(*) FROM dbo.TblLabResultTemplateField x WHERE x.TemplateID=t.IDNumber AND ISNULL(x.Del,0)=0)=1 AND NOT EXISTS(SELECT 1 FROM dbo.TblLabReferenceRange r WHERE r.TemplateFieldID=f.IDNumber AND ISNULL(r.Del,0)=0)) THEN 1 ELSE 0 END", P("@template", SqlDbType.BigInt, templateId), P("@label", SqlDbType.NVarChar, (If(englishName, "")).Trim(), 200)), CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>
    ''' Inserts a template and its fields from the FieldsFor layout and returns the new template ID.
    ''' Each field gets DisplayOrder index + 1, the first unit choice as UnitLabel, the full choice
    ''' list as ConfigOptions, and a CBC group. For example, HGB on lab-r0009 becomes order 3, unit
    ''' "g/dL", options "g/dL|g/L", group "CBC Parameters".
    ''' </summary>
    Private Shared Function CreatePackagedTemplate(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal item As HospitalTemplateItem, ByVal userId As Long) As Long
        Dim fields = FieldsFor(item.Key, item.EnglishName)
        ' The name falls back to the local Name when EnglishName is blank and is cut to 200
        ' characters, the width passed for both TemplateName and TemplateTitle.
        Dim templateName As String = If(String.IsNullOrWhiteSpace(item.EnglishName), item.Name, item.EnglishName).Trim()
        If templateName.Length > 200 Then templateName = templateName.Substring(0, 200)
        Dim templateId = Convert.ToInt64(Scalar(connection, tx, "INSERT dbo.TblLabResultTemplate(TemplateName,TemplateTitle,TemplateKind,IsActive,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@name,@title,@kind,1,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", P("@name", SqlDbType.NVarChar, templateName, 200), P("@title", SqlDbType.NVarChar, templateName, 200), P("@kind", SqlDbType.NVarChar, TemplateKind(item.Key, fields), 30), P("@user", SqlDbType.BigInt, userId)), CultureInfo.InvariantCulture)
        For index = 0 To fields.Length - 1
            Dim field = fields(index)
            Scalar(connection, tx, "INSERT dbo.TblLabResultTemplateField(TemplateID,FieldKey,FieldLabel,FieldKind,UnitLabel,ConfigOptions,GroupName,DisplayOrder,IsRequired,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@template,@key,@label,@kind,@unit,@options,@group,@order,0,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", P("@template", SqlDbType.BigInt, templateId), P("@key", SqlDbType.NVarChar, field.Key, 50), P("@label", SqlDbType.NVarChar, field.Caption, 200), P("@kind", SqlDbType.NVarChar, field.Kind, 20), P("@unit", SqlDbType.NVarChar, DefaultUnit(item.Key, field.Key), 50), P("@options", SqlDbType.NVarChar, FieldOptions(item.Key, field), -1), P("@group", SqlDbType.NVarChar, FieldGroup(item.Key, field.Key), 200), P("@order", SqlDbType.Int, index + 1), P("@user", SqlDbType.BigInt, userId))
        Next
        Return templateId
    End Function

    ''' <summary>
    ''' Moves a service item to the upgraded template only if its newest live mapping row still
    ''' points at the old generic template. If the item now uses a different template, or has no
    ''' live mapping, it returns without writing. The UPDLOCK and HOLDLOCK hints keep that row
    ''' locked until the transaction ends.
    ''' </summary>
    Private Shared Sub RemapUntouchedService(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal itemId As Long, ByVal oldTemplateId As Long, ByVal newTemplateId As Long, ByVal userId As Long)
        Dim currentValue As Object = Scalar(connection, tx, "SELECT TOP(1) TemplateID FROM dbo.TblLabServiceTemplateMap WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item AND ISNULL(Del,0)=0 ORDER BY IDNumber DESC", P("@item", SqlDbType.BigInt, itemId))
        If currentValue Is Nothing OrElse currentValue Is DBNull.Value OrElse Convert.ToInt64(currentValue, CultureInfo.InvariantCulture) <> oldTemplateId Then Return
        ' Soft-deletes every live row that links this item to the old template, then inserts a
        ' live row for the new template. The newest live row, by IDNumber, therefore becomes the
        ' new mapping.
        Scalar(connection, tx, "UPDATE dbo.TblLabServiceTemplateMap SET Del=1,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE ItemID=@item AND TemplateID=@old AND ISNULL(Del,0)=0; INSERT dbo.TblLabServiceTemplateMap(ItemID,TemplateID,SaveUser,SaveDate,SaveTime,Del) VALUES(@item,@new,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); SELECT 1", P("@item", SqlDbType.BigInt, itemId), P("@old", SqlDbType.BigInt, oldTemplateId), P("@new", SqlDbType.BigInt, newTemplateId), P("@user", SqlDbType.BigInt, userId))
    End Sub

    ''' <summary>
    ''' Does the work inside the caller's transaction; EnsureExisting supplies the lock and the
    ''' commit. Each lab item in both catalogs is either created and mapped, or its existing
    ''' template is upgraded in place, and is then linked to its service item. After the loop come
    ''' the units marker, the reference seeders in a fixed order, report groups, and finally the
    ''' references marker.
    ''' </summary>
    Public Shared Sub Ensure(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal userId As Long, ByVal primary As HospitalBootstrapTemplate, ByVal supplemental As HospitalBootstrapTemplate)
        If connection Is Nothing OrElse tx Is Nothing Then Throw New ArgumentNullException("transaction")
        If primary Is Nothing OrElse supplemental Is Nothing Then Throw New ArgumentNullException("catalog")
        For catalogIndex = 0 To 1
            ' catalogIndex 0 is the primary catalog under TemplateKey "Hospital2026" and 1 is the
            ' supplemental one. The key is used only to find the service item each catalog entry
            ' created.
            Dim reference = If(catalogIndex = 0, primary, supplemental)
            Dim referenceKey = If(catalogIndex = 0, "Hospital2026", "HospitalClinicalSupplement2026-09")
            For Each item In reference.Items.Where(Function(candidate) candidate.Kind = "Lab")
                ' itemValue is the TblItem ID created for this catalog key, or Nothing. mapped is
                ' the template already registered for this key under PackageKey. A key present in
                ' both catalogs is visited twice but maps to the same template row.
                Dim itemValue As Object = Scalar(connection, tx, "SELECT TargetID FROM dbo.TblHospitalTemplateMap WHERE TemplateKey=@source AND EntityType=N'Item' AND SourceKey=@key AND ISNULL(Del,0)=0", P("@source", SqlDbType.NVarChar, referenceKey, 80), P("@key", SqlDbType.NVarChar, item.Key, 200))
                Dim mapped As Object = Scalar(connection, tx, "SELECT TargetID FROM dbo.TblHospitalTemplateMap WHERE TemplateKey=@package AND EntityType=N'LabTemplate' AND SourceKey=@key AND ISNULL(Del,0)=0", P("@package", SqlDbType.NVarChar, PackageKey, 80), P("@key", SqlDbType.NVarChar, item.Key, 200))
                Dim templateId As Long
                If mapped IsNot Nothing AndAlso mapped IsNot DBNull.Value Then
                    templateId = Convert.ToInt64(mapped, CultureInfo.InvariantCulture)
                    ' A map row that points at a missing or deleted template stops the whole run
                    ' with an InvalidOperationException, which rolls back everything, instead of
                    ' creating a duplicate mapping.
                    If Convert.ToInt32(Scalar(connection, tx, "SELECT COUNT(*) FROM dbo.TblLabResultTemplate WHERE IDNumber=@id AND ISNULL(Del,0)=0", P("@id", SqlDbType.BigInt, templateId)), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("قالب مختبر مجهز سابقاً غير متاح: " & item.Key)
                    Dim mappedFields = FieldsFor(item.Key, item.EnglishName)
                    ' An upgrade is considered only when the current layout is structured, meaning
                    ' not a single Narrative field, and the stored template is still the untouched
                    ' generic one. For example, a key that now has a VALUE layout but was stored
                    ' as RESULT/Narrative gets a new Numeric template.
                    If mappedFields.Length <> 1 OrElse mappedFields(0).Kind <> "Narrative" Then
                        If IsUntouchedGeneric(connection, tx, templateId, item.EnglishName) Then
                            Dim originalId = templateId
                            templateId = CreatePackagedTemplate(connection, tx, item, userId)
                            ' Repoints the package map row only if it still targets the original
                            ' template. Any other affected-row count, including 0 from a
                            ' concurrent change, throws DBConcurrencyException and rolls back the
                            ' transaction.
                            Using update As New SqlCommand("UPDATE dbo.TblHospitalTemplateMap SET TargetID=@new,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE TemplateKey=@package AND EntityType=N'LabTemplate' AND SourceKey=@key AND TargetID=@old AND ISNULL(Del,0)=0", connection, tx)
                                update.Parameters.AddRange({P("@new", SqlDbType.BigInt, templateId), P("@old", SqlDbType.BigInt, originalId), P("@user", SqlDbType.BigInt, userId), P("@package", SqlDbType.NVarChar, PackageKey, 80), P("@key", SqlDbType.NVarChar, item.Key, 200)})
                                If update.ExecuteNonQuery() <> 1 Then Throw New System.Data.DBConcurrencyException("تغير قالب الحزمة أثناء الترقية.")
                            End Using
                            ' The old generic template row is kept. Only the service mapping
                            ' moves, and only if it still pointed at that template.
                            If itemValue IsNot Nothing AndAlso itemValue IsNot DBNull.Value Then RemapUntouchedService(connection, tx, Convert.ToInt64(itemValue, CultureInfo.InvariantCulture), originalId, templateId, userId)
                        End If
                    End If
                    ' For ferritin, rewrites a stored VALUE label spelled "Ferrtein" to
                    ' "Ferritin", but only when neither the field nor its template has been
                    ' edited. This keeps the label matching the caption that the fill step below
                    ' and SeedCommonChemistryReferences compare against.
                    If item.Key = "lab-r0071-v0-lab" Then Scalar(connection, tx, "UPDATE f SET FieldLabel=N'Ferritin' FROM dbo.TblLabResultTemplateField f JOIN dbo.TblLabResultTemplate t ON t.IDNumber=f.TemplateID WHERE f.TemplateID=@template AND f.FieldKey=N'VALUE' AND f.FieldLabel=N'Ferrtein' AND f.EditUser IS NULL AND t.EditUser IS NULL AND ISNULL(f.Del,0)=0; SELECT 1", P("@template", SqlDbType.BigInt, templateId))
                    For Each mappedField In FieldsFor(item.Key, item.EnglishName)
                        Dim mappedOptions = FieldOptions(item.Key, mappedField)
                        ' Fields with no unit choices and no answer list have nothing to fill,
                        ' such as LabelText, Narrative and unitless fields.
                        If mappedOptions.Length = 0 Then Continue For
                        ' Fills the unit and options of an existing field only when key, label and
                        ' kind all still match the current definition, the field is unedited, its
                        ' unit is empty, and its options are empty or already equal the new list.
                        ' The WHERE clause already requires an empty unit, so UnitLabel always
                        ' becomes the default unit. For example, HGB with options "g/dL|g/L" and
                        ' no unit gets "g/dL".
                        Using fill As New SqlCommand("UPDATE dbo.TblLabResultTemplateField SET UnitLabel=CASE WHEN ISNULL(UnitLabel,N'')=N'' THEN @unit ELSE UnitLabel END, ConfigOptions=CASE WHEN ISNULL(ConfigOptions,N'')=N'' THEN @options ELSE ConfigOptions END WHERE TemplateID=@template AND FieldKey=@key AND FieldLabel=@label AND FieldKind=@kind AND ISNULL(Del,0)=0 AND EditUser IS NULL AND ISNULL(UnitLabel,N'')=N'' AND (ISNULL(ConfigOptions,N'')=N'' OR ConfigOptions=@options)", connection, tx)
                            fill.Parameters.AddRange({P("@unit", SqlDbType.NVarChar, DefaultUnit(item.Key, mappedField.Key), 50), P("@options", SqlDbType.NVarChar, mappedOptions, -1), P("@template", SqlDbType.BigInt, templateId), P("@key", SqlDbType.NVarChar, mappedField.Key, 50), P("@label", SqlDbType.NVarChar, mappedField.Caption, 200), P("@kind", SqlDbType.NVarChar, mappedField.Kind, 20)})
                            fill.ExecuteNonQuery()
                        End Using
                    Next

                    Dim isCbcSource = (item.Key = "lab-r0009-v0-lab" OrElse item.Key = "lab-r0317-v0-lab")
                    ' The CBC upgrade runs only when the template is unedited and none of its
                    ' fields is edited or soft-deleted. Checking deleted fields matters because
                    ' the insert below checks for existing keys without a Del filter.
                    If isCbcSource AndAlso Convert.ToInt32(Scalar(connection, tx, "SELECT (SELECT COUNT(*) FROM dbo.TblLabResultTemplateField WHERE TemplateID=@template AND (EditUser IS NOT NULL OR ISNULL(Del,0)=1)) + (SELECT COUNT(*) FROM dbo.TblLabResultTemplate WHERE IDNumber=@template AND EditUser IS NOT NULL)", P("@template", SqlDbType.BigInt, templateId)), CultureInfo.InvariantCulture) = 0 Then
                        ' Converts differential percentage fields whose stored options were the
                        ' older mixed list "%|10^3/uL|10^9/L" and whose unit is still empty to a
                        ' plain "%" unit and options, matching UnitChoices.
                        Using clearLegacyDifferentialUnits As New SqlCommand("UPDATE dbo.TblLabResultTemplateField SET UnitLabel=N'%',ConfigOptions=N'%' WHERE TemplateID=@template AND FieldKey IN (N'NEUT',N'LYMPH',N'MONO',N'EOS',N'BASO') AND ISNULL(UnitLabel,N'')=N'' AND ConfigOptions=N'%|10^3/uL|10^9/L' AND EditUser IS NULL", connection, tx)
                            clearLegacyDifferentialUnits.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId
                            clearLegacyDifferentialUnits.ExecuteNonQuery()
                        End Using
                        Dim cbcFieldList = CbcFields(item.Key = "lab-r0317-v0-lab")
                        For index = 0 To cbcFieldList.Length - 1
                            Dim cbcField = cbcFieldList(index)
                            ' Per CBC field, inserts the field if no row with that key exists,
                            ' then re-applies group, order and label to unedited live rows whose
                            ' group is empty or already correct and whose label already matches.
                            ' The RDW exception renames a stored "RDW" label to "RDW-CV". For
                            ' example, RDW becomes order 10 in "Analytical Parameters". NEUT_ABS
                            ' is inserted at order 15 on lab-r0317 templates that lacked it.
                            Scalar(connection, tx, "IF NOT EXISTS(SELECT 1 FROM dbo.TblLabResultTemplateField WITH(UPDLOCK,HOLDLOCK) WHERE TemplateID=@template AND FieldKey=@key) INSERT dbo.TblLabResultTemplateField(TemplateID,FieldKey,FieldLabel,FieldKind,UnitLabel,ConfigOptions,GroupName,DisplayOrder,IsRequired,SaveUser,SaveDate,SaveTime,Del) VALUES(@template,@key,@label,N'Numeric',@unit,@options,@group,@order,0,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); UPDATE dbo.TblLabResultTemplateField SET GroupName=@group,DisplayOrder=@order,FieldLabel=@label WHERE TemplateID=@template AND FieldKey=@key AND EditUser IS NULL AND ISNULL(Del,0)=0 AND (ISNULL(GroupName,N'')=N'' OR GroupName=@group) AND (FieldLabel=@label OR (FieldKey=N'RDW' AND FieldLabel=N'RDW')); SELECT 1", P("@template", SqlDbType.BigInt, templateId), P("@key", SqlDbType.NVarChar, cbcField.Key, 50), P("@label", SqlDbType.NVarChar, cbcField.Caption, 200), P("@order", SqlDbType.Int, index + 1), P("@unit", SqlDbType.NVarChar, DefaultUnit(item.Key, cbcField.Key), 50), P("@options", SqlDbType.NVarChar, FieldOptions(item.Key, cbcField), -1), P("@group", SqlDbType.NVarChar, FieldGroup(item.Key, cbcField.Key), 200), P("@user", SqlDbType.BigInt, userId))
                        Next
                    End If
                Else
                    ' First run for this key: the template is created and registered under
                    ' PackageKey. The EnsureExisting fast path counts these rows.
                    templateId = CreatePackagedTemplate(connection, tx, item, userId)
                    Scalar(connection, tx, "INSERT dbo.TblHospitalTemplateMap(TemplateKey,EntityType,SourceKey,TargetID,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.TargetID VALUES(@package,N'LabTemplate',@key,@id,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", P("@package", SqlDbType.NVarChar, PackageKey, 80), P("@key", SqlDbType.NVarChar, item.Key, 200), P("@id", SqlDbType.BigInt, templateId), P("@user", SqlDbType.BigInt, userId))
                End If
                If itemValue IsNot Nothing AndAlso itemValue IsNot DBNull.Value Then
                    Dim itemId = Convert.ToInt64(itemValue, CultureInfo.InvariantCulture)
                    ' A zero or negative item ID is treated as no item, and the linking steps
                    ' below are skipped for this catalog entry.
                    If itemId <= 0 Then Continue For
                    ' Trims the English name and collapses runs of whitespace to one space. For
                    ' example, " Serum  Iron " becomes "Serum Iron".
                    Dim itemName = System.Text.RegularExpressions.Regex.Replace((If(item.EnglishName, "")).Trim(), "\s+", " ")
                    If itemName.Length > 0 Then
                        ' Renames the service item to the English name only when it is unedited
                        ' and live, and its current name is either already that name or the legacy
                        ' name (LegacyName, or Name when that is Nothing). Its second name must
                        ' also be empty or already equal the English name, so user-chosen names
                        ' are kept.
                        Scalar(connection, tx, "UPDATE dbo.TblItem SET ItemName=@name,ItemSecondName=@name WHERE ItemID=@item AND EditUser IS NULL AND ISNULL(Del,0)=0 AND ItemName IN (@name,@legacy) AND ISNULL(ItemSecondName,N'') IN (N'',@name); SELECT 1", P("@name", SqlDbType.NVarChar, itemName, 500), P("@legacy", SqlDbType.NVarChar, If(item.LegacyName, item.Name), 500), P("@item", SqlDbType.BigInt, itemId))
                    End If
                    ' Any mapping row for the item counts here, deleted or not. A link is inserted
                    ' only when the item has never had one, and an existing link is never replaced
                    ' at this step.
                    Dim existingTemplateValue As Object = Scalar(connection, tx, "SELECT TOP(1) TemplateID FROM dbo.TblLabServiceTemplateMap WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item", P("@item", SqlDbType.BigInt, itemId))
                    If existingTemplateValue Is Nothing OrElse existingTemplateValue Is DBNull.Value Then Scalar(connection, tx, "INSERT dbo.TblLabServiceTemplateMap(ItemID,TemplateID,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.TemplateID VALUES(@item,@template,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", P("@item", SqlDbType.BigInt, itemId), P("@template", SqlDbType.BigInt, templateId), P("@user", SqlDbType.BigInt, userId))
                End If
            Next
        Next
        ' The units marker is inserted once per key. The UPDLOCK and HOLDLOCK hints on the
        ' existence check stop a concurrent transaction from inserting the same marker between the
        ' check and the insert.
        Scalar(connection, tx, "IF NOT EXISTS(SELECT 1 FROM dbo.TblHospitalTemplateMap WITH(UPDLOCK,HOLDLOCK) WHERE TemplateKey=@package AND EntityType=N'LabUnits' AND SourceKey=@units AND ISNULL(Del,0)=0) INSERT dbo.TblHospitalTemplateMap(TemplateKey,EntityType,SourceKey,TargetID,SaveUser,SaveDate,SaveTime,Del) VALUES(@package,N'LabUnits',@units,1,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); SELECT 1", P("@package", SqlDbType.NVarChar, PackageKey, 80), P("@units", SqlDbType.NVarChar, UnitPackageKey, 200), P("@user", SqlDbType.BigInt, userId))
        ' The seeders run in this order. Each seeder shown here inserts only for fields with no
        ' reference row at all, so for the fields they cover, the first step that writes a range
        ' for a field keeps it and later steps skip that field.
        LabTemplateSettingsService.SeedPackagedReferences(connection, tx, userId)
        SeedAdultHemoglobinReferences(connection, tx, userId)
        SeedAdultCbcReferences(connection, tx, userId)
        SeedCommonChemistryReferences(connection, tx, userId)
        LabReviewedReferenceCatalog.Seed(connection, tx, userId)
        LabReportGroupService.Seed(connection, tx, userId, primary, supplemental)
        ' The references marker is written last. EnsureExisting skips future runs only when this
        ' marker exists, so a failed run, which is rolled back, retries the whole sequence.
        Scalar(connection, tx, "IF NOT EXISTS(SELECT 1 FROM dbo.TblHospitalTemplateMap WITH(UPDLOCK,HOLDLOCK) WHERE TemplateKey=@package AND EntityType=N'LabReferences' AND SourceKey=@refs AND ISNULL(Del,0)=0) INSERT dbo.TblHospitalTemplateMap(TemplateKey,EntityType,SourceKey,TargetID,SaveUser,SaveDate,SaveTime,Del) VALUES(@package,N'LabReferences',@refs,1,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); SELECT 1", P("@package", SqlDbType.NVarChar, PackageKey, 80), P("@refs", SqlDbType.NVarChar, ReferencePackageKey, 200), P("@user", SqlDbType.BigInt, userId))
    End Sub

    ''' <summary>
    ''' For both CBC package templates, adds one adult row (AgeFrom 18, no upper age) per sex to the
    ''' HGB field. This happens only when the field still has its packaged label and "g/dL" unit, is
    ''' unedited and live, and has no reference row of any kind. A field switched to "g/L" gets
    ''' nothing.
    ''' </summary>
    Private Shared Sub SeedAdultHemoglobinReferences(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal userId As Long)
        Using command As New SqlCommand("INSERT dbo.TblLabReferenceRange(TemplateFieldID,Sex,AgeFrom,UnitLabel,ExpectedText,SaveUser,SaveDate,SaveTime,Del) SELECT f.IDNumber,v.Sex,18,N'g/dL',v.ExpectedText,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0 FROM dbo.TblHospitalTemplateMap m JOIN dbo.TblLabResultTemplateField f ON f.TemplateID=m.TargetID CROSS JOIN (VALUES(N'M',N'13.2-16.6'),(N'F',N'11.6-15.0')) v(Sex,ExpectedText) WHERE m.TemplateKey=@package AND m.EntityType=N'LabTemplate' AND m.SourceKey IN (N'lab-r0009-v0-lab',N'lab-r0317-v0-lab') AND ISNULL(m.Del,0)=0 AND f.FieldKey=N'HGB' AND f.FieldLabel=N'Hemoglobin' AND f.UnitLabel=N'g/dL' AND f.EditUser IS NULL AND ISNULL(f.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblLabReferenceRange r WITH(UPDLOCK,HOLDLOCK) WHERE r.TemplateFieldID=f.IDNumber)", connection, tx)
            command.Parameters.AddRange({P("@user", SqlDbType.BigInt, userId), P("@package", SqlDbType.NVarChar, PackageKey, 80)})
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Adds adult CBC ranges by joining on both field key and unit. A field whose unit was changed,
    ''' such as WBC in "10^9/L", gets no row. Keys with a NULL Sex produce one row; keys with M and
    ''' F produce two. For example, WBC gets 1 row and PLT gets 2. HGB is not listed because the
    ''' method above seeds it.
    ''' </summary>
    Private Shared Sub SeedAdultCbcReferences(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal userId As Long)
        Using command As New SqlCommand("INSERT dbo.TblLabReferenceRange(TemplateFieldID,Sex,AgeFrom,UnitLabel,ExpectedText,SaveUser,SaveDate,SaveTime,Del) SELECT f.IDNumber,v.Sex,18,v.UnitLabel,v.ExpectedText,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0 FROM dbo.TblHospitalTemplateMap m JOIN dbo.TblLabResultTemplateField f ON f.TemplateID=m.TargetID JOIN (VALUES (N'RBC',N'10^6/uL',N'M',N'4.35-5.65'),(N'RBC',N'10^6/uL',N'F',N'3.92-5.13'),(N'HCT',N'%',N'M',N'38.3-48.6'),(N'HCT',N'%',N'F',N'35.5-44.9'),(N'MCV',N'fL',NULL,N'78.2-97.9'),(N'RDW',N'%',N'M',N'11.8-14.5'),(N'RDW',N'%',N'F',N'12.2-16.1'),(N'WBC',N'10^3/uL',NULL,N'3.4-9.6'),(N'PLT',N'10^3/uL',N'M',N'135-317'),(N'PLT',N'10^3/uL',N'F',N'157-371'),(N'NEUT_ABS',N'10^3/uL',NULL,N'1.56-6.45'),(N'LYMPH_ABS',N'10^3/uL',NULL,N'0.95-3.07'),(N'MONO_ABS',N'10^3/uL',NULL,N'0.26-0.81'),(N'EOS_ABS',N'10^3/uL',NULL,N'0.03-0.48'),(N'BASO_ABS',N'10^3/uL',NULL,N'0.01-0.08')) v(FieldKey,UnitLabel,Sex,ExpectedText) ON v.FieldKey=f.FieldKey AND v.UnitLabel=f.UnitLabel WHERE m.TemplateKey=@package AND m.EntityType=N'LabTemplate' AND m.SourceKey IN (N'lab-r0009-v0-lab',N'lab-r0317-v0-lab') AND ISNULL(m.Del,0)=0 AND f.FieldKind=N'Numeric' AND f.EditUser IS NULL AND ISNULL(f.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblLabReferenceRange r WITH(UPDLOCK,HOLDLOCK) WHERE r.TemplateFieldID=f.IDNumber)", connection, tx)
            command.Parameters.AddRange({P("@package", SqlDbType.NVarChar, PackageKey, 80), P("@user", SqlDbType.BigInt, userId)})
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Adds adult ranges for single-VALUE chemistry templates, joining on package source key and
    ''' current unit, and only for unedited, live, Numeric VALUE fields with no reference row. AgeTo
    ''' bounds some rows. Ferritin in "mcg/L", for example, gets three rows: M from 18, F from 18 to
    ''' 50, and F from 51. A field whose unit was switched to the second choice gets none.
    ''' </summary>
    Private Shared Sub SeedCommonChemistryReferences(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal userId As Long)
        Using command As New SqlCommand("INSERT dbo.TblLabReferenceRange(TemplateFieldID,Sex,AgeFrom,AgeTo,UnitLabel,ExpectedText,SaveUser,SaveDate,SaveTime,Del) SELECT f.IDNumber,v.Sex,v.AgeFrom,v.AgeTo,v.UnitLabel,v.ExpectedText,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0 FROM dbo.TblHospitalTemplateMap m JOIN dbo.TblLabResultTemplateField f ON f.TemplateID=m.TargetID JOIN (VALUES (N'lab-r0068-v0-lab',N'mcg/dL',N'M',18,CAST(NULL AS int),N'50-150'),(N'lab-r0068-v0-lab',N'mcg/dL',N'F',18,CAST(NULL AS int),N'35-145'),(N'lab-r0070-v0-lab',N'mcg/dL',CAST(NULL AS nvarchar(10)),18,CAST(NULL AS int),N'250-400'),(N'lab-r0071-v0-lab',N'mcg/L',N'M',18,CAST(NULL AS int),N'31-409'),(N'lab-r0071-v0-lab',N'mcg/L',N'F',18,50,N'6-175'),(N'lab-r0071-v0-lab',N'mcg/L',N'F',51,CAST(NULL AS int),N'11-328'),(N'lab-r0074-v0-lab',N'U/L',N'M',18,CAST(NULL AS int),N'39-308'),(N'lab-r0074-v0-lab',N'U/L',N'F',18,CAST(NULL AS int),N'26-192'),(N'lab-r0077-v0-lab',N'U/L',CAST(NULL AS nvarchar(10)),18,CAST(NULL AS int),N'13-60'),(N'lab-r0013-v0-lab',N'g/dL',CAST(NULL AS nvarchar(10)),1,CAST(NULL AS int),N'3.5-5.0'),(N'lab-r0042-v0-lab',N'mmol/L',CAST(NULL AS nvarchar(10)),18,CAST(NULL AS int),N'22-29'),(N'lab-r0072-v0-lab',N'mmol/L',CAST(NULL AS nvarchar(10)),18,CAST(NULL AS int),N'0.5-2.0'),(N'lab-r0089-v0-lab',N'g/dL',CAST(NULL AS nvarchar(10)),1,CAST(NULL AS int),N'6.3-7.9')) v(SourceKey,UnitLabel,Sex,AgeFrom,AgeTo,ExpectedText) ON v.SourceKey=m.SourceKey AND v.UnitLabel=f.UnitLabel WHERE m.TemplateKey=@package AND m.EntityType=N'LabTemplate' AND ISNULL(m.Del,0)=0 AND f.FieldKey=N'VALUE' AND f.FieldKind=N'Numeric' AND f.EditUser IS NULL AND ISNULL(f.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblLabReferenceRange r WITH(UPDLOCK,HOLDLOCK) WHERE r.TemplateFieldID=f.IDNumber)", connection, tx)
            command.Parameters.AddRange({P("@package", SqlDbType.NVarChar, PackageKey, 80), P("@user", SqlDbType.BigInt, userId)})
            command.ExecuteNonQuery()
        End Using
    End Sub
End Class
