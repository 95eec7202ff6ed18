' Holds a fixed table of blood-analyzer result codes and the helpers that match analyzer output
' against it. A caller looks up an entry with Find, checks that a label fits the entry through
' NormalizeLabel and MarkerAllows, and gets a device-to-field conversion factor from UnitFactor,
' which runs both units through NormalizeUnit inside Multiplier. LabAnalyzerFamily builds on the
' catalog's family tests, which are applied in the order BC, then BS, then CL. All shared state is
' read-only static data, so no call order is required.
Imports System.Text.RegularExpressions

''' <summary>
''' كتالوج موحد لأكواد نتائج جهاز الدم. لكل بند: الكود، واسمه في الجهاز، وتسميته، ومفتاح العمود
''' الأساسي والمفاتيح البديلة، والمرادفات الإنجليزية المستعملة في التسميات، وفئة الوحدة، ووحدة
''' النظام. ويضم الكتالوج دوال تحديد عائلة الجهاز من الموديل واسم الجهاز، وتمييز الأكواد التي
''' لا تحمل نتيجة، وتوحيد الوحدات وحساب معامل التحويل بين وحدة الجهاز ووحدة الحقل.
''' </summary>
Public NotInheritable Class LabAnalyzerCatalog

    ''' <summary>
    ''' Unit classes select a branch in Multiplier, and each class has its own base unit there; a
    ''' class string outside this set makes Multiplier return Nothing.
    ''' </summary>
    Public Const ClassCount9 As String = "Count9"
    Public Const ClassCount12 As String = "Count12"
    Public Const ClassConcentration As String = "Concentration"
    Public Const ClassPercent As String = "Percent"
    Public Const ClassVolume As String = "Volume"
    Public Const ClassMass As String = "Mass"
    Public Const ClassUnitless As String = "Unitless"

    ' أكواد 99MRC التي لا تحمل نتيجة قياس.
    Private Shared ReadOnly NonResultPattern As New Regex("^(01|08|12|15)\d{3}$", RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Find returns the first entry whose Code matches, and each Code here is distinct. Entries
    ''' built with fraction:=True read a device value that has no unit as a 0–1 fraction rather than
    ''' a percent. The marker "#" or "%" is what MarkerAllows compares against the label.
    ''' </summary>
    Private Shared ReadOnly Codes As LabAnalyzerCode() = {
        C("6690-2", "WBC", "WBC", "WBC",
          {"TLC", "WBC_COUNT", "LEUCOCYTES", "LEUKOCYTES"},
          {"WBC", "WBCCOUNT", "TLC", "TOTALWBC", "WHITEBLOODCELLS", "WHITEBLOODCELLCOUNT", "TOTALLEUCOCYTECOUNT", "TOTALLEUKOCYTECOUNT", "LEUCOCYTES", "LEUKOCYTES"},
          ClassCount9, "10^3/uL"),
        C("731-0", "Lymph#", "Lymph#", "LYMPH_ABS",
          {"LYM_ABS", "LYMPHABS", "LYM_COUNT", "LYMPH_COUNT"},
          {"LYMPH#", "LYM#", "LYMPHOCYTESABSOLUTE", "LYMPHOCYTES#", "LYMPHABS", "ABSOLUTELYMPHOCYTES"},
          ClassCount9, "10^3/uL", marker:="#"),
        C("10027", "Mid#", "Mid#", "MID_ABS",
          {"MID_COUNT", "MXD_ABS"},
          {"MID#", "MXD#", "MIDABSOLUTE", "MIDCELLSABSOLUTE", "MIDCELLS#"},
          ClassCount9, "10^3/uL", marker:="#"),
        C("10028", "Gran#", "Gran#", "GRAN_ABS",
          {"GRA_ABS", "GRAN_COUNT"},
          {"GRAN#", "GRA#", "GRANABSOLUTE", "GRANULOCYTESABSOLUTE", "GRANULOCYTES#"},
          ClassCount9, "10^3/uL", marker:="#"),
        C("736-9", "Lymph%", "Lymph%", "LYMPH",
          {"LYM", "LYM_PCT", "LYMPH_PCT", "LYMPHOCYTES"},
          {"LYMPH%", "LYM%", "LYMPHOCYTES", "LYMPHOCYTES%", "LYMPHOCYTE"},
          ClassPercent, "%", fraction:=True, marker:="%"),
        C("10029", "Mid%", "Mid%", "MID",
          {"MID_PCT", "MXD", "MXD_PCT"},
          {"MID%", "MXD%", "MIDCELLS", "MIDCELLS%", "MID"},
          ClassPercent, "%", fraction:=True, marker:="%"),
        C("10030", "Gran%", "Gran%", "GRAN",
          {"GRA", "GRAN_PCT", "GRA_PCT"},
          {"GRAN%", "GRA%", "GRANULOCYTES", "GRANULOCYTES%"},
          ClassPercent, "%", fraction:=True, marker:="%"),
        C("789-8", "RBC", "RBC", "RBC",
          {"RBC_COUNT", "ERYTHROCYTES"},
          {"RBC", "RBCCOUNT", "REDBLOODCELLS", "REDBLOODCELLCOUNT", "ERYTHROCYTES", "REDCELLCOUNT", "TOTALRBC"},
          ClassCount12, "10^6/uL"),
        C("718-7", "HGB", "Hemoglobin", "HGB",
          {"HB", "HEMOGLOBIN", "HAEMOGLOBIN"},
          {"HGB", "HB", "HEMOGLOBIN", "HAEMOGLOBIN"},
          ClassConcentration, "g/dL"),
        C("4544-3", "HCT", "Hematocrit", "HCT",
          {"PCV", "HEMATOCRIT", "HAEMATOCRIT"},
          {"HCT", "PCV", "HEMATOCRIT", "HAEMATOCRIT", "PACKEDCELLVOLUME"},
          ClassPercent, "%", fraction:=True),
        C("787-2", "MCV", "MCV", "MCV",
          Array.Empty(Of String)(),
          {"MCV", "MEANCORPUSCULARVOLUME", "MEANCELLVOLUME"},
          ClassVolume, "fL"),
        C("785-6", "MCH", "MCH", "MCH",
          Array.Empty(Of String)(),
          {"MCH", "MEANCORPUSCULARHEMOGLOBIN", "MEANCELLHEMOGLOBIN"},
          ClassMass, "pg"),
        C("786-4", "MCHC", "MCHC", "MCHC",
          Array.Empty(Of String)(),
          {"MCHC", "MEANCORPUSCULARHEMOGLOBINCONCENTRATION", "MEANCELLHEMOGLOBINCONCENTRATION"},
          ClassConcentration, "g/dL"),
        C("788-0", "RDW-CV", "RDW-CV", "RDW",
          {"RDW_CV", "RDWCV"},
          {"RDWCV", "RDW"},
          ClassPercent, "%"),
        C("21000-5", "RDW-SD", "RDW-SD", "RDW_SD",
          {"RDWSD"},
          {"RDWSD"},
          ClassVolume, "fL"),
        C("777-3", "PLT", "Platelets", "PLT",
          {"PLATELETS", "PLT_COUNT", "PLATELET"},
          {"PLT", "PLATELETS", "PLATELET", "PLATELETCOUNT", "THROMBOCYTES"},
          ClassCount9, "10^3/uL"),
        C("32623-1", "MPV", "MPV", "MPV",
          Array.Empty(Of String)(),
          {"MPV", "MEANPLATELETVOLUME"},
          ClassVolume, "fL"),
        C("32207-3", "PDW", "PDW", "PDW",
          Array.Empty(Of String)(),
          {"PDW", "PLATELETDISTRIBUTIONWIDTH"},
          ClassUnitless, "1"),
        C("10002", "PCT", "Plateletcrit", "PCT",
          {"PLATELETCRIT", "THROMBOCRIT"},
          {"PCT", "PLATELETCRIT", "THROMBOCRIT"},
          ClassPercent, "%"),
        C("10013", "P-LCC", "P-LCC", "P_LCC",
          {"PLCC"},
          {"PLCC", "PLATELETLARGECELLCOUNT"},
          ClassCount9, "10^3/uL"),
        C("10014", "P-LCR", "P-LCR", "P_LCR",
          {"PLCR"},
          {"PLCR", "PLATELETLARGECELLRATIO"},
          ClassPercent, "%", fraction:=True)
    }

    ''' <summary>
    ''' Maps each per-millilitre unit to the per-litre unit with a prefix a thousand times larger,
    ''' because the two are numerically equal: 5 ng/mL is 5 ug/L. Keys are lower-case because
    ''' CanonicalUnit only looks them up after NormalizeUnit.
    ''' </summary>
    Private Shared ReadOnly PerMilliliter As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"uiu/ml", "miu/l"},
        {"miu/ml", "iu/l"},
        {"pg/ml", "ng/l"},
        {"ng/ml", "ug/l"},
        {"ug/ml", "mg/l"},
        {"mg/ml", "g/l"}
    }

    ''' <summary>
    ''' Private constructor: every member is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shorthand that keeps the table compact; an omitted fraction becomes False and an omitted
    ''' marker becomes an empty string.
    ''' </summary>
    Private Shared Function C(code As String, deviceName As String, label As String,
                              primaryKey As String, altKeys As String(), synonyms As String(),
                              unitClass As String, silaUnit As String,
                              Optional fraction As Boolean = False,
                              Optional marker As String = "") As LabAnalyzerCode
        Return New LabAnalyzerCode(code, deviceName, label, primaryKey, altKeys, synonyms,
                                   unitClass, silaUnit, fraction, marker)
    End Function

    Public Shared ReadOnly Property All As IList(Of LabAnalyzerCode)
        Get
            ' Wraps the array in a read-only view, so callers cannot replace entries through this
            ' list.
            Return Array.AsReadOnly(Codes)
        End Get
    End Property

    Public Shared Function Find(code As String) As LabAnalyzerCode
        ' A null code is treated as empty and surrounding spaces are dropped; when nothing
        ' matches, Nothing is returned.
        Dim target As String = If(code, "").Trim()
        Return Codes.FirstOrDefault(Function(item) String.Equals(item.Code, target, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Shared Function IsBcFamily(modelName As String, instrumentName As String) As Boolean
        ' VB string concatenation treats Nothing as "". Removing every space lets "BC 5000" match,
        ' for example "Mindray BC5150" becomes "MINDRAYBC5150" and matches BC\d{2}. A model and
        ' instrument name can also join across the space this way.
        Dim upper As String = (modelName + " " + instrumentName).ToUpperInvariant().Replace(" ", "")
        Return upper.Contains("BC-") OrElse Regex.IsMatch(upper, "BC\d{2}", RegexOptions.CultureInvariant)
    End Function

    Public Shared Function IsBsFamily(modelName As String, instrumentName As String) As Boolean
        ' BC wins over BS, so a name containing both markers counts as BC only.
        If IsBcFamily(modelName, instrumentName) Then Return False
        Dim upper As String = (modelName + " " + instrumentName).ToUpperInvariant().Replace(" ", "")
        ' Accepts "BS-240" and "BS240" alike; the dash is optional and three digits are required.
        Return Regex.IsMatch(upper, "BS-?\d{3}", RegexOptions.CultureInvariant)
    End Function

    Public Shared Function IsClFamily(modelName As String, instrumentName As String) As Boolean
        ' CL is tested only after BC and BS have failed. This keeps the three families mutually
        ' exclusive.
        If IsBcFamily(modelName, instrumentName) OrElse IsBsFamily(modelName, instrumentName) Then Return False
        Dim upper As String = (modelName + " " + instrumentName).ToUpperInvariant().Replace(" ", "")
        Return Regex.IsMatch(upper, "CL-?\d{3,4}I", RegexOptions.CultureInvariant)
    End Function

    Public Shared Function IsNonResultCode(code As String, codingSystem As String, valueType As String) As Boolean
        ' A value type of "IS" marks a non-result regardless of the coding system or the code.
        If String.Equals(If(valueType, "").Trim(), "IS", StringComparison.OrdinalIgnoreCase) Then Return True
        Dim system As String = If(codingSystem, "").Trim()
        ' An empty coding system is treated like 99MRC; any other named system never yields a
        ' non-result from the code pattern.
        If system.Length > 0 AndAlso Not String.Equals(system, "99MRC", StringComparison.OrdinalIgnoreCase) Then Return False
        ' The pattern needs exactly five digits starting with 01, 08, 12 or 15: "12003" matches,
        ' while "10027" and "120031" do not.
        Return NonResultPattern.IsMatch(If(code, "").Trim())
    End Function

    Public Shared Function NormalizeLabel(label As String) As String
        ' Upper-cases the label, then keeps only A–Z, digits, # and %, so "Lymph #" becomes
        ' "LYMPH#" and "RDW-CV" becomes "RDWCV", the same shape as the synonyms in the table.
        Return Regex.Replace(If(label, "").ToUpperInvariant(), "[^A-Z0-9#%]", "", RegexOptions.CultureInvariant)
    End Function

    Public Shared Function NormalizeUnit(unit As String) As String
        ' The order of replacements matters. Lower-casing comes first so the later literals match,
        ' and "*" and "³" become "^" forms before the /mm^3 rewrite below. For example, "10*3/µL"
        ' gives "10^3/ul" and "cells/mcL" gives "cells/ul".
        Dim normalized As String = If(unit, "").Trim().ToLowerInvariant().Replace(" ", "").Replace("µ", "u").Replace("μ", "u").Replace("×", "x").Replace("*", "^").Replace("³", "^3").Replace("mcl", "ul")
        ' Drops only a leading "x" that comes before "10", so "×10^9/L" ends as "10^9/l".
        If normalized.StartsWith("x10", StringComparison.Ordinal) Then normalized = normalized.Substring(1)
        normalized = normalized.Replace("10e9", "10^9").Replace("10e12", "10^12").Replace("10e3", "10^3").Replace("10e6", "10^6")
        ' Cubic millimetres and "cumm" collapse to "/ul", so "/mm³" and "/mm3" both become "/ul".
        normalized = normalized.Replace("/mm^3", "/ul").Replace("/mm3", "/ul").Replace("/cumm", "/ul").Replace("mcg", "ug")
        ' A "?" or a replacement character directly before mol or g at the end of a segment
        ' becomes "u", so "?mol/l" becomes "umol/l".
        normalized = Regex.Replace(normalized, "[?�](?=(mol|g)(/|$))", "u", RegexOptions.CultureInvariant)
        ' The same substitution before "iu" at the start or after a slash, so "?iu/ml" becomes
        ' "uiu/ml".
        normalized = Regex.Replace(normalized, "(^|/)[?�](?=iu(/|$))", "$1u", RegexOptions.CultureInvariant)
        ' A leading p, n, u or m followed by "lu" is rewritten to "iu", so "mlu/ml" becomes
        ' "miu/ml".
        normalized = Regex.Replace(normalized, "^([pnum])lu(?=/|$)", "$1iu", RegexOptions.CultureInvariant)
        Return normalized
    End Function

    Public Shared Function CanonicalUnit(unit As String) As String
        Dim normalized As String = NormalizeUnit(unit)
        Dim canonical As String = Nothing
        ' Example: "uIU/mL" normalizes to "uiu/ml" and then maps to "miu/l"; units not in the map
        ' come back normalized but otherwise unchanged.
        Return If(PerMilliliter.TryGetValue(normalized, canonical), canonical, normalized)
    End Function

    Public Shared Function SameUnit(first As String, second As String) As Boolean
        ' Example: "ng/mL" and "ug/L" both canonicalize to "ug/l", so they compare equal.
        Return String.Equals(CanonicalUnit(first), CanonicalUnit(second), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Returns how many base units of the class one unit equals, or Nothing when the unit is not
    ''' recognised. An empty device unit is taken to be the catalog unit, but an empty field unit
    ''' stays unknown.
    ''' </summary>
    Private Shared Function Multiplier(unitClass As String, unit As String, deviceSide As Boolean, fraction As Boolean, fieldHigh As Decimal?) As Decimal?
        Dim normalized As String = NormalizeUnit(unit)
        Select Case unitClass
            Case ClassCount9
                Select Case normalized
                    Case "10^9/l", "10^3/ul", "k/ul", "thou/ul" : Return 1D
                    ' 1 cell/uL is 0.001 × 10^3/uL, so 7500 /uL maps to 7.5.
                    Case "/ul", "cells/ul" : Return 0.001D
                    Case "" : Return If(deviceSide, 1D, CType(Nothing, Decimal?))
                    Case Else : Return Nothing
                End Select
            Case ClassCount12
                Select Case normalized
                    Case "10^12/l", "10^6/ul", "m/ul", "mill/ul" : Return 1D
                    Case "" : Return If(deviceSide, 1D, CType(Nothing, Decimal?))
                    Case Else : Return Nothing
                End Select
            Case ClassConcentration
                Select Case normalized
                    Case "g/l" : Return 1D
                    ' The concentration base is g/L, so g/dL counts as 10. This class has no
                    ' empty-unit case, so a missing unit on either side gives Nothing.
                    Case "g/dl" : Return 10D
                    Case Else : Return Nothing
                End Select
            Case ClassPercent
                Select Case normalized
                    ' The percent base is a plain fraction: "%" is 0.01, L/L is 1 and mL/L is
                    ' 0.001.
                    Case "%" : Return 0.01D
                    Case "l/l" : Return 1D
                    Case "ml/l" : Return 0.001D
                    Case "", "1"
                        If deviceSide Then Return If(fraction, 1D, 0.01D)
                        ' A unitless field unit is judged from its upper limit: fieldHigh 50 gives
                        ' 0.01 (percent), while 0.52 or exactly 1 gives 1 (fraction). With no
                        ' limit the result is Nothing.
                        Return If(fieldHigh Is Nothing, CType(Nothing, Decimal?), If(fieldHigh.Value > 1D, 0.01D, 1D))
                    Case Else : Return Nothing
                End Select
            Case ClassVolume
                Select Case normalized
                    Case "fl", "um^3" : Return 1D
                    Case "" : Return If(deviceSide, 1D, CType(Nothing, Decimal?))
                    Case Else : Return Nothing
                End Select
            Case ClassMass
                Select Case normalized
                    Case "pg" : Return 1D
                    Case "" : Return If(deviceSide, 1D, CType(Nothing, Decimal?))
                    Case Else : Return Nothing
                End Select
            Case ClassUnitless
                Select Case normalized
                    Case "", "1" : Return 1D
                    Case Else : Return Nothing
                End Select
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Multiplying a device value by the result gives the field's unit. HGB from g/dL to g/L gives
    ''' 10/1 = 10, so 14 becomes 140. HCT from "%" to an empty unit with fieldHigh 0.52 gives 0.01/1
    ''' = 0.01, so 45 becomes 0.45.
    ''' </summary>
    Public Shared Function UnitFactor(entry As LabAnalyzerCode, deviceUnit As String, fieldUnit As String,
                                      fieldHigh As Decimal?) As Decimal?
        If entry Is Nothing Then Return Nothing
        ' Only fraction-eligible entries with an empty or "1" device unit read the device value as
        ' a fraction. For example, Lymph% with no unit gives 1/0.01 = 100 into a "%" field, so
        ' 0.32 becomes 32.
        Dim fraction As Boolean = entry.FractionEligible AndAlso (NormalizeUnit(deviceUnit).Length = 0 OrElse NormalizeUnit(deviceUnit) = "1")
        Dim numerator As Decimal? = Multiplier(entry.UnitClass, deviceUnit, True, fraction, Nothing)
        Dim denominator As Decimal? = Multiplier(entry.UnitClass, fieldUnit, False, False, fieldHigh)
        ' If either side's unit is unrecognised, no factor is produced.
        If numerator Is Nothing OrElse denominator Is Nothing OrElse denominator.Value = 0D Then Return Nothing
        Return numerator.Value / denominator.Value
    End Function

    ''' <summary>
    ''' Expects a NormalizeLabel result and a non-null entry. A "#" label fits only entries with the
    ''' "#" marker. A "%" label fits entries with the "%" marker or any percent-class entry, such as
    ''' "HCT%". No table entry accepts a label that carries both markers.
    ''' </summary>
    Public Shared Function MarkerAllows(entry As LabAnalyzerCode, normalizedLabel As String) As Boolean
        Dim absolute As Boolean = normalizedLabel.Contains("#")
        Dim isPercent As Boolean = normalizedLabel.Contains("%")
        If absolute AndAlso entry.Marker <> "#" Then Return False
        If isPercent AndAlso entry.Marker <> "%" AndAlso entry.UnitClass <> ClassPercent Then Return False
        Return True
    End Function

    Public Shared Function FormatFactor(factor As Decimal) As String
        ' Prints up to six decimals with no trailing zeros and a dot separator: 10 gives "10",
        ' 0.001 gives "0.001", and 1/3 gives "0.333333".
        Return factor.ToString("0.######", Globalization.CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>
''' تحديد عائلة جهاز المختبر: دم BC-xxxx، كيمياء BS-xxx، مناعة CL-xxxxi، وإلا جهاز عام.
''' </summary>
Public NotInheritable Class LabAnalyzerFamily
    Public Const Bc As String = "BC"
    Public Const Bs As String = "BS"
    Public Const Cl As String = "CL"
    ''' <summary>
    ''' "GEN" is the stored value for a general device chosen explicitly; General (empty) is the
    ''' value the methods return.
    ''' </summary>
    Public Const GeneralStored As String = "GEN"
    Public Const General As String = ""

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Tests in the same BC, BS, CL order the catalog predicates enforce; anything unmatched is
    ''' general.
    ''' </summary>
    Public Shared Function Detect(modelName As String, instrumentName As String) As String
        If LabAnalyzerCatalog.IsBcFamily(modelName, instrumentName) Then Return Bc
        If LabAnalyzerCatalog.IsBsFamily(modelName, instrumentName) Then Return Bs
        If LabAnalyzerCatalog.IsClFamily(modelName, instrumentName) Then Return Cl
        Return General
    End Function

    Public Shared Function Resolve(storedFamily As String, modelName As String, instrumentName As String) As String
        ' A recognised stored family overrides detection, case- and space-insensitively. A stored
        ' "bs" stays BS even if the model name reads BC-. Empty or unknown values fall back to
        ' Detect.
        Select Case If(storedFamily, "").Trim().ToUpperInvariant()
            Case Bc : Return Bc
            Case Bs : Return Bs
            Case Cl : Return Cl
            Case GeneralStored : Return General
            Case Else : Return Detect(modelName, instrumentName)
        End Select
    End Function

    Public Shared Function OfRow(row As DataRow) As String
        If row Is Nothing Then Return General
        ' A missing column or a DBNull value reads as "", so rows from tables lacking these
        ' columns still resolve.
        Dim read As Func(Of String, String) = Function(column)
                                                  Return If(row.Table.Columns.Contains(column) AndAlso Not row.IsNull(column),
                                                            Convert.ToString(row(column), Globalization.CultureInfo.InvariantCulture), "")
                                              End Function
        Return Resolve(read("DeviceFamily"), read("ModelName"), read("InstrumentName"))
    End Function

    Public Shared Function UsesBarcodeOnly(family As String) As Boolean
        ' True only for BS and CL; BC, general and any other string give False.
        Return family = Bs OrElse family = Cl
    End Function

    Public Shared Function Title(family As String) As String
        Select Case family
            Case Bc : Return "دم BC"
            Case Bs : Return "كيمياء BS"
            Case Cl : Return "مناعة CL"
            ' General, and any value not listed above, share this title.
            Case Else : Return "جهاز عام"
        End Select
    End Function
End Class

''' <summary>
''' A plain settings holder with no behaviour. Array and list properties start empty rather than
''' Nothing, so readers can enumerate them without a null check unless a caller assigns Nothing.
''' </summary>
Public NotInheritable Class LabChemistryAnalyte
    Public Property Key As String = ""
    Public Property Label As String = ""
    Public Property DeviceAliases As String() = {}
    Public Property TitleAliases As String() = {}
    Public Property PanelFieldKeys As String() = {}
    Public Property PackageKeys As String() = {}
    Public Property Units As New List(Of KeyValuePair(Of String, Integer))()
    Public Property AllowCreateField As Boolean
End Class
