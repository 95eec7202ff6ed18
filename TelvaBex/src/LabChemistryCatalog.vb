''' <summary>
''' Holds a fixed, in-memory catalog of chemistry analytes and maps the names, titles, panel keys
''' and package codes an analyzer or report supplies onto exactly one catalog entry, or to Nothing
''' when the match is missing or ambiguous. The catalog is built once, when the type is first used;
''' building it rejects any device alias that repeats or that is also a non-result name. Device
''' names and titles both go through NameWords, which upper-cases them, drops long parenthesised
''' text and trailing method codes, and splits the rest into words. Unit helpers then check a device
''' unit against the analyte's unit list and give the number of decimals stored with it.
''' </summary>
Public NotInheritable Class LabChemistryCatalog
    ''' <summary>
    ''' Names that resolve to no analyte: Resolve and IsNonResultName compare them against the
    ''' joined words of a device name, and Build refuses any device alias found here.
    ''' </summary>
    Private Shared ReadOnly NonResultNames As New HashSet(Of String)(StringComparer.Ordinal) From {"SI", "SERUMINDEX", "LIH", "HB", "WATER", "BLANK"}
    ''' <summary>
    ''' Words that may trail an analyte name without changing it; Resolve strips runs of them from
    ''' the end of the word list, so "UREA KINETIC UV" still resolves to Urea.
    ''' </summary>
    Private Shared ReadOnly MethodWords As New HashSet(Of String)(StringComparer.Ordinal) From {
        "ENZYMATIC", "KINETIC", "METHOD", "GOD", "POD", "PAP", "HK", "HEXOKINASE", "JAFFE", "SARCOSINE",
        "OXIDASE", "VANADATE", "DSA", "DCA", "IFCC", "UV", "SERUM", "PLASMA", "COLORIMETRIC",
        "ENDPOINT", "RATE", "TEST", "ASSAY", "LIQUID", "REAGENT"}
    ''' <summary>
    ''' Matched as substrings of the letters and digits of a name, not as whole words, so "Urine
    ''' Creatinine" becomes "URINECREATININE" and is excluded because it contains "URINE".
    ''' </summary>
    Private Shared ReadOnly ExcludedWords As String() = {
        "URINE", "URIN", "CSF", "FLUID", "24H", "24HR", "24HOUR", "OGTT", "TOLERANCE", "CLEARANCE",
        "SYNOVIAL", "PLEURAL", "ASCITIC", "PERITONEAL", "HPLC", "TITER", "TITRE", "STOOL", "SEMEN",
        "ABG", "VBG", "GASES", "RATIOURINE"}
    ''' <summary>
    ''' Strips one separator-led short token from the end, such as " 2" or "-HK". The lookbehinds
    ''' keep the G or E after "IG" and the D after "BIL", so "IG G" joins to "IGG" and "BIL D" to
    ''' "BILD" instead of losing the letter.
    ''' </summary>
    Private Shared ReadOnly MethodSuffix As New Text.RegularExpressions.Regex("[\s\-_]+(II|III|IV|(?<!IG[\s\-_]+)G|S|V|(?<!BIL[\s\-_]+)D|H|HK|J|L|P|O|(?<!IG[\s\-_]+)E|U|\d)$", Text.RegularExpressions.RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Removes parenthesised text of four or more characters, such as "(HEXOKINASE)", while short
    ''' groups stay: "LP(A)" splits into LP and A and joins to "LPA".
    ''' </summary>
    Private Shared ReadOnly LongParentheses As New Text.RegularExpressions.Regex("\(([^)]{4,})\)", Text.RegularExpressions.RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Runs after upper-casing, so every character other than A-Z, digits, '#' and '%' counts as a
    ''' separator.
    ''' </summary>
    Private Shared ReadOnly WordSplit As New Text.RegularExpressions.Regex("[^A-Z0-9#%]+", Text.RegularExpressions.RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Finds the first 'r' or 'R' followed by four digits anywhere in a key; in "r00451" it matches
    ''' "r0045".
    ''' </summary>
    Private Shared ReadOnly PackageNumber As New Text.RegularExpressions.Regex("r\d{4}", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Must stay below NonResultNames, because shared fields are set in text order and Build reads
    ''' that set; if Build throws, the type fails to initialise on first use.
    ''' </summary>
    Private Shared ReadOnly Analytes As LabChemistryAnalyte() = Build()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds one analyte from comma-separated strings. Each units part must be "unit=decimals":
    ''' "mg/dL=0,mmol/L=2" gives mg/dL with 0 decimals and mmol/L with 2, and "=2" gives an empty
    ''' unit name with 2 decimals.
    ''' </summary>
    Private Shared Function A(key As String, label As String, device As String, titles As String,
            panel As String, packages As String, units As String, Optional allowCreate As Boolean = False) As LabChemistryAnalyte
        Dim item As New LabChemistryAnalyte With {
            .Key = key, .Label = label, .AllowCreateField = allowCreate,
            .DeviceAliases = Parts(device), .TitleAliases = Parts(titles),
            .PanelFieldKeys = Parts(panel), .PackageKeys = Parts(packages)}
        For Each part In Parts(units)
            Dim bits = part.Split("="c)
            item.Units.Add(New KeyValuePair(Of String, Integer)(bits(0), Convert.ToInt32(bits(1), Globalization.CultureInfo.InvariantCulture)))
        Next
        Return item
    End Function

    ''' <summary>
    ''' Turns Nothing into an empty array, trims each part and drops empty ones, so " GLU, ,GLUC"
    ''' gives GLU and GLUC.
    ''' </summary>
    Private Shared Function Parts(text As String) As String()
        Return (If(text, "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)) _
            .Select(Function(part) part.Trim()).Where(Function(part) part.Length > 0).ToArray()
    End Function

    Private Shared Function Build() As LabChemistryAnalyte()
        Dim list As New List(Of LabChemistryAnalyte) From {
            A("GLU", "Glucose", "GLU,GLUCOSE,GLUC", "GLUCOSE,GLUCOSERBS,GLUCOSEFBS,GLUCOSERANDOM,GLUCOSEFASTING,RBS,FBS,BLOODSUGAR,SUGAR,RANDOMBLOODSUGAR,FASTINGBLOODSUGAR", "", "r0004,r0005", "mg/dL=0,mmol/L=2"),
            A("UREA", "Urea", "UREA", "UREA,UREASERUM,BLOODUREA,SERUMUREA", "UREA", "r0091", "mg/dL=0,mmol/L=1"),
            A("BUN", "BUN", "BUN,UREAN,UREANITROGEN", "BUN,BLOODUREANITROGEN", "", "r0331", "mg/dL=0,mmol/L=1"),
            A("CREA", "Creatinine", "CREA,CREATININE,CRE,CREAT", "CREATININE,CREATININESERUM,SERUMCREATININE", "CREAT", "r0045", "mg/dL=2,umol/L=0"),
            A("UA", "Uric acid", "UA,URICACID,URIC", "URICACID,URICACIDSERUM,SERUMURICACID", "", "r0095", "mg/dL=1,umol/L=0"),
            A("ALT", "ALT", "ALT,GPT,ALTGPT,SGPT", "ALT,GPT,GPTALT,ALTGPT,SGPT,ALTSGPT,ALANINEAMINOTRANSFERASE", "ALT", "r0061", "U/L=0,IU/L=0"),
            A("AST", "AST", "AST,GOT,ASTGOT,SGOT", "AST,GOT,GOTAST,ASTGOT,SGOT,ASTSGOT,ASPARTATEAMINOTRANSFERASE", "AST", "r0060", "U/L=0,IU/L=0"),
            A("ALP", "ALP", "ALP,ALKALINEPHOSPHATASE,ALKP", "ALP,ALKALINEPHOSPHATASE,ALKALINEPHOSPHATES", "ALP", "r0014", "U/L=0,IU/L=0"),
            A("GGT", "GGT", "GGT,GT,GAMMAGT,GGTP", "GGT,GAMMAGT,GAMMAGLUTAMYLTRANSFERASE,GAMMAGLUTAMYLTRANSPEPTIDASE", "GGT", "r0059,r0062", "U/L=0,IU/L=0"),
            A("TBIL", "Total bilirubin", "TBIL,TBILIRUBIN,TOTALBILIRUBIN,BILT,BILIRUBINTOTAL", "BILIRUBINTOTAL,TOTALBILIRUBIN,TBIL", "BILIT", "r0020", "mg/dL=2,umol/L=1"),
            A("DBIL", "Direct bilirubin", "DBIL,DIRECTBILIRUBIN,BILD,BILIRUBINDIRECT", "BILIRUBINDIRECT,DIRECTBILIRUBIN,DBIL", "BILID", "r0021", "mg/dL=2,umol/L=1"),
            A("IBIL", "Indirect bilirubin", "IBIL,INDIRECTBILIRUBIN", "BILIRUBININDIRECT,INDIRECTBILIRUBIN,INDIRECTBILIRUBIN", "", "r0022", "mg/dL=2,umol/L=1"),
            A("TP", "Total protein", "TP,TOTALPROTEIN,PROTEINTOTAL", "TOTALPROTEIN,TOTALPROTEINSERUM,PROTEINTOTAL,SERUMTOTALPROTEIN", "PROTEIN", "r0089", "g/dL=1,g/L=1"),
            A("ALB", "Albumin", "ALB,ALBUMIN", "ALBUMIN,ALBUMINSERUM,SERUMALBUMIN", "ALBUMIN", "r0013", "g/dL=1,g/L=1"),
            A("GLOB", "Globulin", "GLO,GLOB,GLOBULIN", "GLOBULIN", "", "", "g/dL=1,g/L=1"),
            A("AG", "A/G ratio", "AG,AGRATIO", "AGRATIO,ALBUMINGLOBULINRATIO", "", "", "=2"),
            A("TC", "Cholesterol", "TC,CHOL,CHOLESTEROL,TCHO,TCHOL", "CHOLESTEROL,CHOLESTEROLTOTAL,TOTALCHOLESTEROL", "", "r0038", "mg/dL=0,mmol/L=2"),
            A("TG", "Triglycerides", "TG,TRIGLYCERIDE,TRIGLYCERIDES,TRIG", "TRIGLYCERIDE,TRIGLYCERIDES,TG", "", "r0094", "mg/dL=0,mmol/L=2"),
            A("HDL", "HDL", "HDL,HDLC,HDLCHOLESTEROL", "HDL,HDLC,HDLCHOLESTEROL", "", "r0039", "mg/dL=0,mmol/L=2"),
            A("LDL", "LDL", "LDL,LDLC,LDLCHOLESTEROL", "LDL,LDLC,LDLCHOLESTEROL", "", "r0040", "mg/dL=0,mmol/L=2"),
            A("VLDL", "VLDL", "VLDL,VLDLC", "VLDL,VLDLTEST,VLDLC", "", "r0219", "mg/dL=0,mmol/L=2"),
            A("CA", "Calcium", "CA,CALCIUM", "CALCIUM,CALCIUMTOTAL,TOTALCALCIUM", "", "r0031", "mg/dL=1,mmol/L=2"),
            A("P", "Phosphorus", "P,PHOS,PHOSPHORUS,PHOSPHATE,IP,INORGANICPHOSPHORUS", "PHOSPHORUS,PHOSPHATE,INORGANICPHOSPHORUS", "", "r0082", "mg/dL=1,mmol/L=2"),
            A("MG", "Magnesium", "MG,MAGNESIUM", "MAGNESIUM", "", "r0078", "mg/dL=1,mmol/L=2"),
            A("NA", "Sodium", "NA,SODIUM", "SODIUM,NA", "SODIUM", "r0032", "mmol/L=0,mEq/L=0"),
            A("K", "Potassium", "K,POTASSIUM", "POTASSIUM,K", "POTASSIUM", "r0033", "mmol/L=1,mEq/L=1"),
            A("CL", "Chloride", "CL,CHLORIDE", "CHLORIDE,CL", "CHLORIDE", "r0034", "mmol/L=0,mEq/L=0"),
            A("CO2", "Bicarbonate", "CO2,TCO2,BICARBONATE,HCO3", "BICARBONATE,CO2,TOTALCO2,HCO3", "", "r0042", "mmol/L=0"),
            A("LAC", "Lactate", "LAC,LACTATE,LACTICACID", "LACTATE,LACTICACID", "", "r0072", "mmol/L=1"),
            A("AMY", "Amylase", "AMY,AAMY,AMYLASE", "AMYLASE,AMYLASESERUM", "", "r0015", "U/L=0,IU/L=0"),
            A("LIP", "Lipase", "LIP,LIPASE", "LIPASE", "", "r0077", "U/L=0,IU/L=0"),
            A("LDH", "LDH", "LDH,LD,LACTATEDEHYDROGENASE", "LDH,LACTATEDEHYDROGENASE", "", "r0073", "U/L=0,IU/L=0"),
            A("CK", "CK", "CK,CPK,CREATINEKINASE", "CK,CPK,CKCPK,CREATINEKINASE", "", "r0074", "U/L=0,IU/L=0"),
            A("CKMB", "CK-MB", "CKMB", "CKMB", "", "r0023", "U/L=0,IU/L=0,ng/mL=1", True),
            A("FE", "Iron", "FE,IRON,SERUMIRON", "IRON,SERUMIRON,FE", "", "r0068", "ug/dL=0,umol/L=1"),
            A("TIBC", "TIBC", "TIBC", "TIBC,TOTALIRONBINDINGCAPACITY", "", "r0070", "ug/dL=0,umol/L=1"),
            A("UIBC", "UIBC", "UIBC", "UIBC,UNSATURATEDIRONBINDINGCAPACITY", "", "r0069", "ug/dL=0,umol/L=1", True),
            A("FER", "Ferritin", "FER,FERRITIN", "FERRITIN", "", "r0071", "ng/mL=1,ug/L=1"),
            A("HBA1C", "HbA1c", "HBA1C,A1C,GHB", "HBA1C", "", "r0008", "%=1,mmol/mol=0"),
            A("CRP", "CRP", "CRP,FRCRP,CRPFR", "CRP,CRPQUANTITATIVE,CREACTIVEPROTEIN,QUANTITATIVECRP", "", "", "mg/L=1,mg/dL=2"),
            A("HSCRP", "hs-CRP", "HSCRP", "HSCRP,HIGHSENSITIVITYCRP,HIGHSENSITIVECRP", "", "", "mg/L=2"),
            A("ASO", "ASO", "ASO,ASOT,ASLO", "ASO,ASOT,ANTISTREPTOLYSINO", "", "r0018", "IU/mL=0", True),
            A("RF", "RF", "RF", "RF,RHEUMATOIDFACTOR", "", "", "IU/mL=1"),
            A("C3", "C3", "C3", "C3,COMPLEMENTC3", "", "r0027", "g/L=2,mg/dL=0"),
            A("C4", "C4", "C4", "C4,COMPLEMENTC4", "", "r0028", "g/L=2,mg/dL=0"),
            A("IGA", "IgA", "IGA", "IGA,IMMUNOGLOBULINA,IMMUNOGLOBULINIGA,TOTALIGA", "", "r0067,r0334", "g/L=2,mg/dL=0"),
            A("IGG", "IgG", "IGG", "IGG,IMMUNOGLOBULING,IMMUNOGLOBULINIGG", "", "r0065", "g/L=2,mg/dL=0"),
            A("IGM", "IgM", "IGM", "IGM,IMMUNOGLOBULINM,IMMUNOGLOBULINMIGM,TOTALIGM", "", "r0066,r0335", "g/L=2,mg/dL=0"),
            A("IGE", "IgE", "IGE", "IGE,IGETOTAL,TOTALIGE", "", "r0188", "IU/mL=1"),
            A("TRF", "Transferrin", "TRF,TRANSFERRIN", "TRANSFERRIN", "", "r0093", "g/L=2,mg/dL=0", True),
            A("NH3", "Ammonia", "NH3,AMM,AMMONIA", "AMMONIA", "", "r0081", "umol/L=0"),
            A("CYSC", "Cystatin C", "CYSC,CYSTATINC", "CYSTATINC", "", "", ""),
            A("APOA1", "ApoA1", "APOA1", "APOA1,APOLIPOPROTEINA1", "", "", ""),
            A("APOB", "ApoB", "APOB", "APOB,APOLIPOPROTEINB", "", "", ""),
            A("LPA", "Lp(a)", "LPA", "LPA,LIPOPROTEINA", "", "", ""),
            A("DDIMER", "D-Dimer", "DDIMER,DDI", "DDIMER", "", "", ""),
            A("MYO", "Myoglobin", "MYO,MYOGLOBIN", "MYOGLOBIN", "", "", ""),
            A("B2MG", "Beta-2 microglobulin", "B2MG,BETA2MICROGLOBULIN", "B2MG,BETA2MICROGLOBULIN", "", "", ""),
            A("HCY", "Homocysteine", "HCY,HOMOCYSTEINE", "HOMOCYSTEINE", "", "", ""),
            A("CHE", "Cholinesterase", "CHE,CHOLINESTERASE", "CHOLINESTERASE", "", "", ""),
            A("G6PD", "G6PD", "G6PD", "G6PD,GLUCOSE6PHOSPHATEDEHYDROGENASE", "", "", ""),
            A("ADA", "ADA", "ADA,ADENOSINEDEAMINASE", "ADA,ADENOSINEDEAMINASE", "", "", ""),
            A("MALB", "Microalbumin", "MALB,MICROALBUMIN", "MICROALBUMIN", "", "", "")
        }
        ' Filled only to detect repeated device aliases across all entries; the stored keys are
        ' not read afterwards.
        Dim aliases As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For Each item In list
            For Each alias_ In item.DeviceAliases
                If NonResultNames.Contains(alias_) Then Throw New InvalidOperationException("Chemistry alias is a non-result name: " & alias_)
                If aliases.ContainsKey(alias_) Then Throw New InvalidOperationException("Duplicate chemistry alias: " & alias_)
                aliases(alias_) = item.Key
            Next
        Next
        Return list.ToArray()
    End Function

    ''' <summary>
    ''' Wraps the array in a read-only view, so callers cannot replace entries in the catalog.
    ''' </summary>
    Public Shared ReadOnly Property All As IList(Of LabChemistryAnalyte)
        Get
            Return Array.AsReadOnly(Analytes)
        End Get
    End Property

    ''' <summary>
    ''' Exact, case-sensitive match on Key; Nothing or an unknown key returns Nothing.
    ''' </summary>
    Public Shared Function Find(key As String) As LabChemistryAnalyte
        Return Analytes.FirstOrDefault(Function(item) String.Equals(item.Key, If(key, ""), StringComparison.Ordinal))
    End Function

    Friend Shared Function NameWords(deviceName As String) As List(Of String)
        ' Upper-cases before the Greek mapping. Both cases of each letter are still listed, so
        ' "α-Amylase" becomes "A-AMYLASE" and then words A and AMYLASE, which join to the alias
        ' AAMY... only if the words match exactly; here they join to "AAMYLASE".
        Dim value = (If(deviceName, "")).Trim().ToUpperInvariant()
        value = value.Replace("α", "A").Replace("Α", "A").Replace("β", "B").Replace("Β", "B") _
            .Replace("γ", "G").Replace("Γ", "G").Replace("μ", "U").Replace("Μ", "U").Replace("µ", "U")
        value = LongParentheses.Replace(value, " ")
        ' Two passes strip up to two trailing tokens: "CREA-J 2" loses " 2" on the first pass and
        ' "-J" on the second, leaving "CREA". Trimming before each pass keeps the end anchor on
        ' real text.
        For i = 1 To 2
            value = MethodSuffix.Replace(value.Trim(), "")
        Next
        Return WordSplit.Split(value).Where(Function(word) word.Length > 0).ToList()
    End Function

    Public Shared Function Resolve(deviceName As String) As LabChemistryAnalyte
        ' Example: "Glucose (Hexokinase) - HK" loses the parenthesised text and then "- HK",
        ' giving the single word GLUCOSE, which matches the Glucose device alias.
        Dim words = NameWords(deviceName)
        If words.Count = 0 Then Return Nothing
        ' Words are joined without separators, so "Uric Acid" and "URIC-ACID" both give URICACID.
        Dim fullName = String.Concat(words)
        If NonResultNames.Contains(fullName) Then Return Nothing
        Dim full = Analytes.Where(Function(item) item.DeviceAliases.Contains(fullName)).ToList()
        If full.Count = 1 Then Return full(0)
        If full.Count > 1 Then Return Nothing
        ' Tries the longest core first. For UREA, KINETIC, UV it first tests the tail "UV" with
        ' the core UREAKINETIC, then the tail "KINETIC UV" with the core UREA. Only tails made
        ' entirely of method words are tried, and the first word is always kept as the core.
        For minimumWordIndex = words.Count - 1 To 1 Step -1
            Dim tail = words.Skip(minimumWordIndex).ToList()
            If Not tail.All(Function(word) MethodWords.Contains(word)) Then Continue For
            Dim coreName = String.Concat(words.Take(minimumWordIndex))
            Dim matches = Analytes.Where(Function(item) item.DeviceAliases.Contains(coreName)).ToList()
            If matches.Count = 1 Then Return matches(0)
            If matches.Count > 1 Then Return Nothing
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same word cleanup as Resolve, so "SI - 2" still counts as the non-result name SI.
    ''' </summary>
    Public Shared Function IsNonResultName(deviceName As String) As Boolean
        Dim words = NameWords(deviceName)
        Return words.Count > 0 AndAlso NonResultNames.Contains(String.Concat(words))
    End Function

    Public Shared Function NormalizeTitle(text As String) As String
        Return String.Concat(NameWords(text))
    End Function

    ''' <summary>
    ''' Does not use NameWords: parentheses and suffixes are kept, so "Glucose (OGTT)" is excluded
    ''' because its letters contain "OGTT".
    ''' </summary>
    Public Shared Function IsExcludedName(text As String) As Boolean
        Dim name = System.Text.RegularExpressions.Regex.Replace((If(text, "")).ToUpperInvariant(), "[^A-Z0-9]", "",
            System.Text.RegularExpressions.RegexOptions.CultureInvariant)
        Return ExcludedWords.Any(Function(word) name.Contains(word))
    End Function

    ''' <summary>
    ''' Example: "Glucose (Fasting)" loses "(FASTING)" and gives GLUCOSE, while "Glucose Fasting"
    ''' gives GLUCOSEFASTING. Both match only the Glucose titles. More than one matching entry
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function ResolveTitle(text As String) As LabChemistryAnalyte
        Dim title = NormalizeTitle(text)
        If title.Length = 0 Then Return Nothing
        Dim matches = Analytes.Where(Function(item) item.TitleAliases.Contains(title)).ToList()
        Return If(matches.Count = 1, matches(0), Nothing)
    End Function

    ''' <summary>
    ''' Panel keys are only trimmed and upper-cased, with no word cleanup, so "creat" matches CREAT
    ''' but "CREAT-2" matches nothing.
    ''' </summary>
    Public Shared Function ResolvePanelField(fieldKey As String) As LabChemistryAnalyte
        Dim key = (If(fieldKey, "")).Trim().ToUpperInvariant()
        If key.Length = 0 Then Return Nothing
        Dim matches = Analytes.Where(Function(item) item.PanelFieldKeys.Contains(key)).ToList()
        Return If(matches.Count = 1, matches(0), Nothing)
    End Function

    ''' <summary>
    ''' Returns the code in lower case, so "PKG-R0045-A" gives "r0045" to match the catalog
    ''' spelling. The result is empty, not Nothing, when no code is found.
    ''' </summary>
    Public Shared Function PackageNumberOf(sourceKey As String) As String
        Dim match = PackageNumber.Match(If(sourceKey, ""))
        Return If(match.Success, match.Value.ToLowerInvariant(), "")
    End Function

    ''' <summary>
    ''' Unlike the other resolvers, a code listed by more than one entry returns the earlier entry
    ''' in the catalog instead of Nothing.
    ''' </summary>
    Public Shared Function ResolvePackage(sourceKey As String) As LabChemistryAnalyte
        Dim item = PackageNumberOf(sourceKey)
        If item.Length = 0 Then Return Nothing
        Return Analytes.FirstOrDefault(Function(analyte) analyte.PackageKeys.Contains(item))
    End Function

    ''' <summary>
    ''' Nothing means the unit is rejected. An analyte with no units accepts the device unit as
    ''' given, trimmed, with Nothing turned into an empty string. Otherwise the catalog's own
    ''' spelling of the first unit that SameUnit accepts is returned.
    ''' </summary>
    Public Shared Function AllowedUnit(analyte As LabChemistryAnalyte, deviceUnit As String) As String
        If analyte Is Nothing Then Return Nothing
        If analyte.Units.Count = 0 Then Return If(deviceUnit, "").Trim()
        For Each unit In analyte.Units
            If LabAnalyzerCatalog.SameUnit(unit.Key, deviceUnit) Then Return unit.Key
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the decimals stored with the first unit that SameUnit accepts. It returns Nothing
    ''' for a missing analyte, an unmatched unit or an empty unit list, so callers must handle "no
    ''' rule" separately from zero.
    ''' </summary>
    Public Shared Function DecimalsFor(analyte As LabChemistryAnalyte, unit As String) As Integer?
        If analyte Is Nothing Then Return Nothing
        For Each item In analyte.Units
            If LabAnalyzerCatalog.SameUnit(item.Key, unit) Then Return item.Value
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The label comes first, and later options are added only if not already present, compared
    ''' case-sensitively. Example: label "mg/dL" with "mg/dL|mmol/L;mg/dL" gives mg/dL then mmol/L.
    ''' </summary>
    Public Shared Function UnitOptions(unitLabel As String, configOptions As String) As List(Of String)
        Dim result As New List(Of String)
        Dim label = If(unitLabel, "").Trim()
        If label.Length > 0 Then result.Add(label)
        For Each option_ In (If(configOptions, "")).Split(New Char() {"|"c, ";"c, ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
            Dim item = option_.Trim()
            If item.Length > 0 AndAlso Not result.Any(Function(existing) String.Equals(existing, item, StringComparison.Ordinal)) Then
                result.Add(item)
            End If
        Next
        Return result
    End Function

    Public Shared Function MatchFieldUnit(unitLabel As String, configOptions As String, deviceUnit As String) As String
        Dim target = If(deviceUnit, "").Trim()
        Dim options = UnitOptions(unitLabel, configOptions)
        ' With no device unit, only an empty label or the label "1" counts as a match. A field
        ' labelled "mg/dL" returns Nothing.
        If target.Length = 0 Then
            Dim label = If(unitLabel, "").Trim()
            Return If(label.Length = 0 OrElse label = "1", label, Nothing)
        End If
        ' Looks for an option equal to the device unit after NormalizeUnit first, over the whole
        ' list, so such an option wins even when an earlier option would pass the SameUnit loop
        ' below.
        For Each option_ In options
            If String.Equals(LabAnalyzerCatalog.NormalizeUnit(option_), LabAnalyzerCatalog.NormalizeUnit(target), StringComparison.Ordinal) Then Return option_
        Next
        For Each option_ In options
            If LabAnalyzerCatalog.SameUnit(option_, target) Then Return option_
        Next
        Return Nothing
    End Function
End Class
