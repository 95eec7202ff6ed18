' Maps instrument test names, report titles, panel field keys and package codes onto a fixed table
' of immunoassay analytes. It also bundles these lookups, and a parallel chemistry set, into
' per-family resolver objects. The table is built once, when the class is first used, and building
' it throws if two rows claim the same device alias or package code. Name, title and panel-field
' lookups pass the text through NormalizeName, so case, spacing, punctuation and a few Greek
' letters do not matter. Name and title lookups try the full name before the name with its
' parenthesized text removed. LabAnalyteResolver.ForFamily turns a family code into one of two
' shared bundles of delegates and flags that point at these functions.
Imports System.Text.RegularExpressions

Public NotInheritable Class LabImmunoassayCatalog
    ''' <summary>
    ''' IsExcludedName looks for these inside the whole normalized name, not as separate words, so
    ''' "URINE HCG" and "HCGURINE" both match.
    ''' </summary>
    Private Shared ReadOnly ExcludedWords() As String = New String() {
        "URINE", "URIN", "CSF", "FLUID", "STOOL", "SEMEN", "SALIVA", "AMNIOTIC"}
    ''' <summary>
    ''' Unlike ExcludedWords, these must match a complete token of the upper-cased text, so "PCR"
    ''' excludes "HIV PCR" but not "HIVPCR".
    ''' </summary>
    Private Shared ReadOnly ExcludedTokens() As String = New String() {
        "RAPID", "PCR", "RNA", "DNA", "VIRAL", "STRIP", "CARD", "CASSETTE"}
    ''' <summary>
    ''' If a parenthesized group holds any of these tokens, NameCandidates keeps the parentheses in
    ''' the name, so "PSA (Free)" is never reduced to plain "PSA".
    ''' </summary>
    Private Shared ReadOnly QualifierTokens() As String = New String() {
        "FREE", "RAPID", "PCR", "RNA", "DNA", "VIRAL", "LOAD", "STRIP", "CARD", "CASSETTE",
        "URINE", "URIN", "24H", "24HR", "24HRS", "INDEX", "RATIO", "125", "125OH", "IGM", "IGG", "IGA", "AVIDITY"}
    Private Shared ReadOnly Parentheses As New Regex("\([^)]*\)", RegexOptions.CultureInvariant)
    Private Shared ReadOnly TokenSplit As New Regex("[^A-Z0-9]+", RegexOptions.CultureInvariant)
    Private Shared ReadOnly NonAlphanumeric As New Regex("[^A-Z0-9]", RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Matches the first "r" followed by four digits anywhere in a key, in either case; "PKG_R0128"
    ''' yields "R0128", and "r01234" yields "r0123".
    ''' </summary>
    Private Shared ReadOnly PackageNumber As New Regex("r\d{4}", RegexOptions.CultureInvariant Or RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Declared after the regexes and built by Build when the type initializes; a duplicate alias
    ''' or package makes that initializer throw, so every member of the class fails from then on.
    ''' </summary>
    Private Shared ReadOnly Analytes() As LabChemistryAnalyte = Build()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds one table row. Each text argument is a comma list split by Parts. Each unit entry is
    ''' "name=integer", and the integer is parsed with the invariant culture, so "uIU/mL=2" adds the
    ''' pair ("uIU/mL", 2). An entry without "=" or with a non-numeric value throws.
    ''' </summary>
    Private Shared Function A(key As String, label As String, device As String, titles As String, panel As String,
                              packages As String, units As String) As LabChemistryAnalyte
        Dim row As New LabChemistryAnalyte With {
            .Key = key, .Label = label, .AllowCreateField = True, .DeviceAliases = Parts(device),
            .TitleAliases = Parts(titles), .PanelFieldKeys = Parts(panel), .PackageKeys = Parts(packages)}
        For Each part As String In Parts(units)
            Dim value() As String = part.Split("="c)
            row.Units.Add(New KeyValuePair(Of String, Integer)(value(0), Convert.ToInt32(value(1), Globalization.CultureInfo.InvariantCulture)))
        Next
        Return row
    End Function

    ''' <summary>
    ''' A null or empty list gives an empty array; entries are trimmed and blanks dropped, so
    ''' "r0128, ,r0134" gives {"r0128", "r0134"}.
    ''' </summary>
    Private Shared Function Parts(text As String) As String()
        Return If(text, "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries).Select(
            Function(part) part.Trim()).Where(Function(part) part.Length > 0).ToArray
    End Function

    ''' <summary>
    ''' Every alias list here is already upper-case A–Z and digits, the form NormalizeName produces.
    ''' Lookups compare them with Contains, so a lower-case or punctuated alias added here could
    ''' never match.
    ''' </summary>
    Private Shared Function Build() As LabChemistryAnalyte()
        Dim rows As New List(Of LabChemistryAnalyte) From {
            A("TSH", "TSH", "TSH,HTSH,USTSH,TSH3G,TSH3RDGEN,ULTRATSH", "TSH,THYROIDSTIMULATINGHORMONE,USTSH,TSHULTRASENSITIVE", "TSH", "r0128,r0134", "uIU/mL=2,mIU/L=2"),
            A("FT3", "Free T3", "FT3,FREET3", "FT3,FREET3,FREETRIIODOTHYRONINE", "FT3", "r0129", "pmol/L=2,pg/mL=2"),
            A("FT4", "Free T4", "FT4,FREET4", "FT4,FREET4,FREETHYROXINE", "FT4", "r0130", "pmol/L=2,ng/dL=2"),
            A("T3", "Total T3", "T3,TT3,TOTALT3", "T3,TT3,TOTALT3,TRIIODOTHYRONINE", "T3,TT3", "r0126", "nmol/L=2,ng/mL=2,ng/dL=0"),
            A("T4", "Total T4", "T4,TT4,TOTALT4", "T4,TT4,TOTALT4,THYROXINE", "T4,TT4", "r0127", "nmol/L=1,ug/dL=2"),
            A("HCG", "Beta hCG", "HCG,BHCG,BETAHCG,TOTALHCG,HCGBETA,THCG", "HCG,BHCG,BETAHCG,SERUMHCG,BHCGQUANTITATIVE,HCGQUANTITATIVE", "HCG,BHCG", "r0103,r0104,r0332", "mIU/mL=1,IU/L=1"),
            A("PSA", "Total PSA", "PSA,TPSA,TOTALPSA", "PSA,TPSA,TOTALPSA,PSATOTAL,PROSTATESPECIFICANTIGEN", "PSA,TPSA", "r0123", "ng/mL=2"),
            A("FPSA", "Free PSA", "FPSA,FREEPSA", "FPSA,FREEPSA,PSAFREE", "FPSA", "r0124", "ng/mL=2"),
            A("CEA", "CEA", "CEA", "CEA,CARCINOEMBRYONICANTIGEN", "CEA", "r0108", "ng/mL=2"),
            A("AFP", "AFP", "AFP", "AFP,ALPHAFETOPROTEIN", "AFP", "r0109", "ng/mL=2,IU/mL=2"),
            A("CA125", "CA 125", "CA125", "CA125", "CA125", "r0105", "U/mL=1"),
            A("CA153", "CA 15-3", "CA153", "CA153", "CA153", "r0106", "U/mL=1"),
            A("CA199", "CA 19-9", "CA199", "CA199", "CA199", "r0107", "U/mL=1"),
            A("FERR", "Ferritin", "FERRITIN,FER,FERR", "FERRITIN,SERUMFERRITIN", "FERRITIN,FERR", "r0071", "ng/mL=1,ug/L=1"),
            A("VITD", "Vitamin D (25-OH)", "VITD,VD,VITD3,VITAMIND,25OHD,25OHVITD,25OHVITAMIND,25OHVD,TOTALVITD", "VITD,VITAMIND,25OHVITAMIND,VITAMIND3,25OHD,VITAMIND25OH", "VITD", "r0173", "ng/mL=1,nmol/L=1"),
            A("B12", "Vitamin B12", "B12,VB12,VITB12,VITAMINB12", "B12,VITB12,VITAMINB12", "B12", "r0172", "pg/mL=0,pmol/L=0"),
            A("FOLATE", "Folate", "FOLATE,FOL,FOLICACID", "FOLATE,FOLICACID,SERUMFOLATE", "FOLATE", "r0121", "ng/mL=1,nmol/L=1"),
            A("CORT", "Cortisol", "CORTISOL,CORT", "CORTISOL,SERUMCORTISOL,CORTISOLAM,CORTISOLPM", "CORTISOL", "r0116,r0117", "ug/dL=1,nmol/L=0"),
            A("INS", "Insulin", "INSULIN,INS", "INSULIN,FASTINGINSULIN", "INSULIN", "r0142", "uIU/mL=1,pmol/L=0"),
            A("CPEP", "C-peptide", "CPEPTIDE,CPEP,CP", "CPEPTIDE", "CPEPTIDE", "r0118", "ng/mL=2,pmol/L=0"),
            A("PRL", "Prolactin", "PRL,PROLACTIN", "PROLACTIN,PRL", "PRL", "r0145", "ng/mL=1,uIU/mL=0,mIU/L=0"),
            A("LH", "LH", "LH", "LH,LUTEINIZINGHORMONE", "LH", "r0143", "mIU/mL=2,IU/L=2"),
            A("FSH", "FSH", "FSH", "FSH,FOLLICLESTIMULATINGHORMONE", "FSH", "r0125", "mIU/mL=2,IU/L=2"),
            A("E2", "Estradiol", "E2,ESTRADIOL,OESTRADIOL", "E2,ESTRADIOL,OESTRADIOL", "E2", "r0120,r0315", "pg/mL=0,pmol/L=0"),
            A("PROG", "Progesterone", "PROG,PROGESTERONE,PRGE", "PROGESTERONE", "PROG", "r0146", "ng/mL=2,nmol/L=1"),
            A("TESTO", "Testosterone", "TESTO,TESTOSTERONE,TES,TESTOS", "TESTOSTERONE,TOTALTESTOSTERONE", "TESTO", "r0147", "ng/dL=0,ng/mL=2,nmol/L=2"),
            A("PTH", "PTH", "PTH,IPTH,INTACTPTH", "PTH,IPTH,INTACTPTH,PARATHYROIDHORMONE", "PTH", "r0133", "pg/mL=1,pmol/L=1"),
            A("ATPO", "Anti-TPO", "ATPO,ANTITPO,TPOAB,TPO", "ANTITPO,ATPO,TPOAB,ANTITHYROIDPEROXIDASE", "ATPO", "r0132", "IU/mL=1"),
            A("ATG", "Anti-Tg", "ATG,ANTITG,TGAB", "ANTITG,ATG,TGAB,ANTITHYROGLOBULIN", "ATG", "r0088", "IU/mL=1"),
            A("AMH", "AMH", "AMH", "AMH,ANTIMULLERIANHORMONE", "AMH", "r0101", "ng/mL=2,pmol/L=1"),
            A("IGE", "Total IgE", "IGE,TOTALIGE", "IGE,TOTALIGE,SERUMIGE", "IGE", "r0188", "IU/mL=1,kU/L=1"),
            A("TROP", "Troponin I", "CTNI,TNI,HSCTNI,HSTNI,TROPONINI,TROPONIN", "TROPONIN,TROPONINI,CTNI,HSTROPONIN", "TROP", "r0148", "ng/mL=3,ng/L=0,pg/mL=0"),
            A("PCT", "Procalcitonin", "PCT,PROCALCITONIN", "PROCALCITONIN,PCT", "PROCALCITONIN", "r0144", "ng/mL=2"),
            A("HBSAG", "HBsAg (COI)", "HBSAG", "HBSAG,HEPATITISBSURFACEANTIGEN", "HBSAG", "r0200", "IU/mL=2,COI=2,S/CO=2"),
            A("AHBS", "Anti-HBs", "HBSAB,ANTIHBS,AHBS", "ANTIHBS,HBSAB,AHBS", "AHBS", "r0199", "mIU/mL=1,IU/L=1"),
            A("HCV", "Anti-HCV (COI)", "HCV,ANTIHCV,HCVAB", "HCV,ANTIHCV,HCVAB,HEPATITISC", "HCV", "r0207,r0208", "COI=2,S/CO=2"),
            A("HIV", "HIV Ag/Ab (COI)", "HIV,HIVAGAB,HIV12,HIVCOMBO,HIV12AGAB", "HIV,HIVAGAB,HIV12,HIVCOMBO,HIVTEST", "HIV", "r0205", "COI=2,S/CO=2"),
            A("IL6", "IL-6", "IL6,INTERLEUKIN6", "IL6,INTERLEUKIN6", "IL6", "", "pg/mL=1")}
        ' These dictionaries exist only to detect reuse. Device aliases and package codes must be
        ' unique across all rows, and within one row, which keeps Resolve and ResolvePackage to at
        ' most one match. Title aliases and panel keys are not checked, so their lookups guard
        ' against ambiguity themselves.
        Dim aliases As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Dim packages As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For Each row As LabChemistryAnalyte In rows
            For Each alias_ As String In row.DeviceAliases
                If aliases.ContainsKey(alias_) Then
                    Throw New InvalidOperationException("Immunoassay alias " & alias_ & " is used twice.")
                End If
                aliases(alias_) = row.Key
            Next
            For Each package As String In row.PackageKeys
                If packages.ContainsKey(package) Then
                    Throw New InvalidOperationException("Immunoassay package " & package & " is used twice.")
                End If
                packages(package) = row.Key
            Next
        Next
        Return rows.ToArray
    End Function

    Public Shared ReadOnly Property All() As IList(Of LabChemistryAnalyte)
        Get
            ' Returns a read-only wrapper, so callers can read the table but cannot replace its
            ' entries.
            Return Array.AsReadOnly(Analytes)
        End Get
    End Property

    Public Shared Function Find(key As String) As LabChemistryAnalyte
        ' Matches the internal key exactly and case-sensitively; "tsh" finds nothing, and null is
        ' treated as an empty key.
        Return Analytes.FirstOrDefault(Function(item) String.Equals(item.Key, If(key, ""), StringComparison.Ordinal))
    End Function

    ''' <summary>
    ''' Example: " β-hCG " becomes "BHCG" and "Free T4 (serum)" becomes "FREET4SERUM"; null gives an
    ''' empty string.
    ''' </summary>
    Public Shared Function NormalizeName(text As String) As String
        Dim value As String = (If(text, "")).Trim.ToUpperInvariant
        value = value.Replace("α"c, "A"c).Replace("Α"c, "A"c).Replace("β"c, "B"c).Replace("Β"c, "B"c).
                Replace("μ"c, "U"c).Replace("Μ"c, "U"c).Replace("µ"c, "U"c)
        Return NonAlphanumeric.Replace(value, "")
    End Function

    ''' <summary>
    ''' Returns one candidate when a parenthesized group holds a qualifier, otherwise two: the full
    ''' name first, then the name with every group removed. "TSH (3rd gen)" gives {"TSH3RDGEN",
    ''' "TSH"}, and "PSA (Free)" gives only {"PSAFREE"}.
    ''' </summary>
    Private Shared Function NameCandidates(text As String) As String()
        Dim full As String = NormalizeName(text)
        Dim hasQualifier As Boolean = Parentheses.Matches(If(text, "")).Cast(Of Match).Any(Function(group)
            Dim raw As String = group.Value.ToUpperInvariant
            ' The group is tested token by token and also as a whole normalized string, so "(24
            ' h)" is caught through "24H" even though neither "24" nor "H" is a qualifier.
            Return TokenSplit.Split(raw).Any(Function(token) QualifierTokens.Contains(token)) OrElse
                   QualifierTokens.Contains(NormalizeName(raw))
        End Function)
        Return If(hasQualifier, New String() {full}, New String() {full,
            NormalizeName(Parentheses.Replace(If(text, ""), " "))})
    End Function

    ''' <summary>
    ''' Tries each candidate in order and returns the first one that matches exactly one row's
    ''' device alias. "Vitamin D (25-OH)" misses on "VITAMIND25OH", then hits VITD through
    ''' "VITAMIND". No hit on any candidate gives Nothing.
    ''' </summary>
    Public Shared Function Resolve(deviceName As String) As LabChemistryAnalyte
        For Each candidate As String In NameCandidates(deviceName)
            If candidate.Length = 0 Then Continue For
            Dim result As List(Of LabChemistryAnalyte) = Analytes.Where(
                Function(item) item.DeviceAliases.Contains(candidate)).ToList
            If result.Count = 1 Then Return result(0)
        Next
        Return Nothing
    End Function

    Public Shared Function IsNonResultName(deviceName As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' True when the normalized name contains an excluded word, or when any whole token of the
    ''' upper-cased raw text is an excluded token. "TSH strip" is excluded by its token, while "TSH"
    ''' alone is not.
    ''' </summary>
    Public Shared Function IsExcludedName(text As String) As Boolean
        Dim name As String = NormalizeName(text)
        If ExcludedWords.Any(Function(word) name.Contains(word)) Then Return True
        Dim tokens() As String = TokenSplit.Split((If(text, "")).ToUpperInvariant)
        Return tokens.Any(Function(token) ExcludedTokens.Contains(token))
    End Function

    ''' <summary>
    ''' Works like Resolve but also accepts title aliases. Because titles are not checked for
    ''' uniqueness, a candidate that hits several rows is skipped. "PSA (Free)" fails Resolve but
    ''' resolves here to FPSA through the title alias "PSAFREE".
    ''' </summary>
    Public Shared Function ResolveTitle(text As String) As LabChemistryAnalyte
        For Each candidate As String In NameCandidates(text)
            If candidate.Length = 0 Then Continue For
            Dim result As List(Of LabChemistryAnalyte) = Analytes.Where(
                Function(item) item.TitleAliases.Contains(candidate) OrElse item.DeviceAliases.Contains(candidate)).ToList
            If result.Count = 1 Then Return result(0)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses only the normalized key; there is no parenthesis handling. An empty key, no match or
    ''' more than one match all give Nothing.
    ''' </summary>
    Public Shared Function ResolvePanelField(fieldKey As String) As LabChemistryAnalyte
        Dim key As String = NormalizeName(fieldKey)
        If key.Length = 0 Then Return Nothing
        Dim result As List(Of LabChemistryAnalyte) = Analytes.Where(
            Function(item) item.PanelFieldKeys.Contains(key)).ToList
        Return If(result.Count = 1, result(0), Nothing)
    End Function

    ''' <summary>
    ''' Only the first package code found in the key is used, lower-cased to fit the table. Because
    ''' Build keeps package codes unique, FirstOrDefault returns the only possible row; IL6 has no
    ''' package, so no key reaches it.
    ''' </summary>
    Public Shared Function ResolvePackage(sourceKey As String) As LabChemistryAnalyte
        Dim match As Match = PackageNumber.Match(If(sourceKey, ""))
        If Not match.Success Then Return Nothing
        Dim code As String = match.Value.ToLowerInvariant
        Return Analytes.FirstOrDefault(Function(item) item.PackageKeys.Contains(code))
    End Function

    ''' <summary>
    ''' Both names resolve: the result compares the keys, so "FT4" and "Free T4" match. Only one
    ''' resolves: the result is False. Neither resolves: the normalized texts are compared, so
    ''' "Foo-1" and "foo 1" match.
    ''' </summary>
    Public Shared Function SameAnalyte(firstName As String, secondName As String) As Boolean
        Dim first As LabChemistryAnalyte = Resolve(firstName)
        Dim second As LabChemistryAnalyte = Resolve(secondName)
        If first IsNot Nothing AndAlso second IsNot Nothing Then
            Return String.Equals(first.Key, second.Key, StringComparison.Ordinal)
        End If
        If first IsNot Nothing OrElse second IsNot Nothing Then Return False
        Return String.Equals(NormalizeName(firstName), NormalizeName(secondName), StringComparison.Ordinal)
    End Function
End Class

''' <summary>
''' Groups a family's lookup delegates and behavior flags so calling code can treat chemistry and
''' immunoassay data the same way.
''' </summary>
Public NotInheritable Class LabAnalyteResolver
    ''' <summary>
    ''' Chemistry sets SameAnalyte to Nothing and leaves RequireAnalyteUnit False, so code using
    ''' this bundle must check SameAnalyte for Nothing before calling it.
    ''' </summary>
    Public Shared ReadOnly Chemistry As New LabAnalyteResolver With {
        .Title = "الكيمياء", .Resolve = AddressOf LabChemistryCatalog.Resolve,
        .IsNonResultName = AddressOf LabChemistryCatalog.IsNonResultName,
        .IsExcludedName = AddressOf LabChemistryCatalog.IsExcludedName,
        .ResolvePackage = AddressOf LabChemistryCatalog.ResolvePackage,
        .ResolveTitle = AddressOf LabChemistryCatalog.ResolveTitle,
        .ResolvePanelField = AddressOf LabChemistryCatalog.ResolvePanelField,
        .CreateBesideQualitative = False, .SameAnalyte = Nothing}
    Public Shared ReadOnly Immunoassay As New LabAnalyteResolver With {
        .Title = "المناعة", .Resolve = AddressOf LabImmunoassayCatalog.Resolve,
        .IsNonResultName = AddressOf LabImmunoassayCatalog.IsNonResultName,
        .IsExcludedName = AddressOf LabImmunoassayCatalog.IsExcludedName,
        .ResolvePackage = AddressOf LabImmunoassayCatalog.ResolvePackage,
        .ResolveTitle = AddressOf LabImmunoassayCatalog.ResolveTitle,
        .ResolvePanelField = AddressOf LabImmunoassayCatalog.ResolvePanelField,
        .CreateBesideQualitative = True,
        .SameAnalyte = AddressOf LabImmunoassayCatalog.SameAnalyte, .RequireAnalyteUnit = True}

    ''' <summary>
    ''' The private constructor leaves the two shared instances as the only ones, but their
    ''' properties stay publicly settable, so any change made to them is seen by every user.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Property Title As String = ""
    Public Property Resolve As Func(Of String, LabChemistryAnalyte)
    Public Property IsNonResultName As Func(Of String, Boolean)
    Public Property IsExcludedName As Func(Of String, Boolean)
    Public Property ResolvePackage As Func(Of String, LabChemistryAnalyte)
    Public Property ResolveTitle As Func(Of String, LabChemistryAnalyte)
    Public Property ResolvePanelField As Func(Of String, LabChemistryAnalyte)
    Public Property CreateBesideQualitative As Boolean
    Public Property SameAnalyte As Func(Of String, String, Boolean)
    Public Property RequireAnalyteUnit As Boolean

    ''' <summary>
    ''' A blank or null field unit always fits. Otherwise the unit must match one of the analyte's
    ''' listed units under LabAnalyzerCatalog.SameUnit. The analyte must not be null, because its
    ''' Units are read whenever a unit is given.
    ''' </summary>
    Public Shared Function FieldUnitFits(analyte As LabChemistryAnalyte, fieldUnit As String) As Boolean
        Dim unit As String = If(fieldUnit, "").Trim
        Return unit.Length = 0 OrElse analyte.Units.Any(Function(item) LabAnalyzerCatalog.SameUnit(item.Key, unit))
    End Function

    ''' <summary>
    ''' Only the exact codes "BS" and "CL" select a bundle; any other value, including null, gives
    ''' Nothing, which callers must handle.
    ''' </summary>
    Public Shared Function ForFamily(family As String) As LabAnalyteResolver
        Select Case family
            Case "BS" : Return Chemistry
            Case "CL" : Return Immunoassay
            Case Else : Return Nothing
        End Select
    End Function
End Class
