' Holds a read-only table of laboratory reference-interval definitions, built once by the shared
' initializer and keyed by a source key, optionally followed by "|" and a field key. Find maps a
' template field to its definition. Seed walks every entry, asks the database for matching numeric
' template fields that have no reference ranges yet, and hands each field to InsertReferences,
' which writes one row per interval inside the caller's transaction. Definition validates its
' intervals when it is constructed, so one malformed entry makes Build throw and leaves the whole
' class unusable from its first access. Interval and Definition also render intervals as readable
' text.
Option Strict On
Option Explicit On
Imports System.Globalization

Public NotInheritable Class LabReviewedReferenceCatalog
    Public Const Version As String = "ReviewedReferences2026-09-26"
    Public Const ReviewedOn As String = "2026-09-26"
    ''' <summary>
    ''' Keys come in two shapes: the bare source key, for whole-result entries created through Add,
    ''' and "sourceKey|FIELD" for per-field entries such as the differential rows. Keys use ordinal,
    ''' case-sensitive comparison.
    ''' </summary>
    Private Shared ReadOnly Catalog As Dictionary(Of String, Definition) =
        Build()

    ''' <summary>
    ''' The constructor is private because every member is shared, so no instance is ever needed.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The field key "VALUE" maps to the bare source key and any other field key maps to
    ''' "source|field", which is the reverse of the split in Seed. For example, ("lab-r0317-v0-lab",
    ''' "NEUT") looks up "lab-r0317-v0-lab|NEUT", while ("lab-r0004-v0-lab", "VALUE") looks up
    ''' "lab-r0004-v0-lab".
    ''' </summary>
    Public Shared Function Find(sourceKey As String,
                                fieldKey As String) As Definition
        ' If either key is missing, the method returns no definition and never builds a composite
        ' key.
        If sourceKey Is Nothing OrElse fieldKey Is Nothing Then
            Return Nothing
        End If
        ' When the key is absent, TryGetValue leaves found as Nothing, so callers get Nothing for
        ' unknown keys as well.
        Dim found As Definition = Nothing
        Catalog.TryGetValue(sourceKey &
                            If(fieldKey = "VALUE", "", "|" & fieldKey),
                            found)
        Return found
    End Function

    ''' <summary>
    ''' Registers one shared Definition instance under every "|"-separated id, so "0008|0313" yields
    ''' two keys that point to the same object. Dictionary.Add throws on a duplicate key, whether it
    ''' repeats inside ids or across calls, and that failure aborts Build.
    ''' </summary>
    Private Shared Sub Add(result As Dictionary(Of String, Definition),
                           ids As String,
                           definition As Definition)
        For Each id As String In ids.Split("|"c)
            result.Add("lab-r" & id & "-v0-lab", definition)
        Next
    End Sub

    ''' <summary>
    ''' Builds the whole table eagerly. Any constructor validation error or duplicate key surfaces
    ''' here, during type initialization.
    ''' </summary>
    Private Shared Function Build() As Dictionary(Of String, Definition)
        Dim result As New Dictionary(Of String, Definition)(
            StringComparer.Ordinal)

        ' Each row holds the field key, the caption and the range text. All rows share a single
        ' source key and the "%" unit.
        Dim differentials As String()() = {
            New String() {"NEUT", "Neutrophils", "40-60"},
            New String() {"LYMPH", "Lymphocytes", "20-40"},
            New String() {"MONO", "Monocytes", "2-8"},
            New String() {"EOS", "Eosinophils", "1-4"},
            New String() {"BASO", "Basophils", "0.5-1"}}
        ' These entries are added directly rather than through Add, because the field key has to
        ' be appended after "|". The first row, for example, becomes "lab-r0317-v0-lab|NEUT" with
        ' one interval, "40-60" in "%" for all sexes from age 18.
        For Each row As String() In differentials
            result.Add("lab-r0317-v0-lab|" & row(0),
                        New Definition(row(1), "%", "003657",
                            "Adult whole-blood differential percentage; not an absolute count. General published example, not analyzer-specific. Band neutrophils are not immature granulocyte counts.",
                            {New Interval("%", row(2))}))
        Next

        ' Glucose
        Add(result, "0004",
            New Definition("Glucose, random", "mg/dL|mmol/L", "003482",
                           "Adults; depends on the last meal. Not a fasting interval or a diagnostic threshold.",
                           {New Interval("mg/dL", "Random, meal-dependent: usually <=125"),
                            New Interval("mmol/L", "Random, meal-dependent: usually <=6.9")}))
        ' Two ids share one definition. The first unit, "%", is the default unit that Seed matches
        ' against the field's unit label.
        Add(result, "0008|0313",
            New Definition("HbA1c", "%|mmol/mol", "003640",
                           "Adult screening decision limit, not an individualized treatment target. Hemoglobin variants and altered red-cell survival affect interpretation. IFCC equivalence: https://ngsp.org/ifcc.asp",
                           {New Interval("%", "Screening: <5.7"),
                            New Interval("mmol/mol", "Screening: <39")}))
        Add(result, "0031",
            New Definition("Calcium, total", "mg/dL|mmol/L", "003477",
                           "Blood/serum; packaged for adults only. Pediatric intervals are not inferred. Total calcium, not ionized calcium; interpret with albumin.",
                           {New Interval("mg/dL", "8.8-10.3"),
                            New Interval("mmol/L", "2.20-2.58")}))
        Add(result, "0128|0134",
            New Definition("TSH", "mIU/L|uIU/mL", "003684",
                           "Nonpregnant adults only; not a pregnancy-specific or pediatric interval.",
                           {New Interval("mIU/L", "Nonpregnant adult: 0.4-4.8"),
                            New Interval("uIU/mL", "Nonpregnant adult: 0.4-4.8")}))
        ' The intervals are sex-specific: "M" and "F" each get one interval per unit. The female
        ' text spans several lines joined with vbLf, and it still has to satisfy the 500-character
        ' limit checked in the Definition constructor.
        Add(result, "0104|0332",
            New Definition("hCG, quantitative", "mIU/mL|IU/L", "003510",
                           "Adult serum quantitative hCG. Pregnancy and gestational age are not inferred. General examples, not a cobas or FIA-specific assay interval; verify assay suitability once in settings.",
                           {New Interval("mIU/mL", "<2", "M"),
                            New Interval("IU/L", "<2", "M"),
                            New Interval("mIU/mL",
                                "Nonpregnant: <5" & vbLf &
                                "Pregnancy (gestational weeks):" & vbLf &
                                "3: 5-72; 4: 10-708" & vbLf &
                                "5: 217-8245; 6: 152-32177" & vbLf &
                                "7: 4059-153767; 8: 31366-149094" & vbLf &
                                "9: 59109-135901; 10: 44186-170409" & vbLf &
                                "12: 27107-201165; 14: 24302-93646" & vbLf &
                                "15: 12540-69747; 16: 8904-55332" & vbLf &
                                "17: 8240-51793; 18: 9649-55271", "F"),
                            New Interval("IU/L",
                                "Nonpregnant: <5" & vbLf &
                                "Pregnancy (gestational weeks):" & vbLf &
                                "3: 5-72; 4: 10-708" & vbLf &
                                "5: 217-8245; 6: 152-32177" & vbLf &
                                "7: 4059-153767; 8: 31366-149094" & vbLf &
                                "9: 59109-135901; 10: 44186-170409" & vbLf &
                                "12: 27107-201165; 14: 24302-93646" & vbLf &
                                "15: 12540-69747; 16: 8904-55332" & vbLf &
                                "17: 8240-51793; 18: 9649-55271", "F")}))

        ' Additional laboratory packages with stable MedlinePlus sources.
        Add(result, "0005",
            New Definition("Glucose, fasting", "mg/dL|mmol/L", "003482",
                           "Adults; at least 8 hours fasting. Not a random glucose, pregnancy OGTT or treatment target.",
                           {New Interval("mg/dL", "Fasting >=8 h: 70-99"),
                            New Interval("mmol/L", "Fasting >=8 h: 3.9-5.5")}))
        ' Like the other single-band entries, this one has no sex or age arguments, so each
        ' interval applies to all sexes from age 18 with no upper age.
        Add(result, "0094",
            New Definition("Triglycerides", "mg/dL|mmol/L", "003493",
                           "Adult fasting 8-12 hour sample; desirable decision limit, not an individualized treatment target. Pregnancy affects results.",
                           {New Interval("mg/dL", "Fasting desirable: <150"),
                            New Interval("mmol/L", "Fasting desirable: <1.69")}))
        Add(result, "0027",
            New Definition("Complement C3", "mg/dL|g/L", "003539",
                           "Blood/serum; packaged for adults only. Pediatric intervals are not inferred.",
                           {New Interval("mg/dL", "88-201"),
                            New Interval("g/L", "0.88-2.01")}))
        Add(result, "0028",
            New Definition("Complement C4", "mg/dL|g/L", "003354",
                           "Blood/serum; packaged for adults only. Pediatric intervals are not inferred.",
                           {New Interval("mg/dL", "15-45"),
                            New Interval("g/L", "0.15-0.45")}))
        Add(result, "0065",
            New Definition("Immunoglobulin G (IgG)", "mg/dL|g/L", "003544",
                           "Blood/serum; packaged for adults only. Pediatric intervals are not inferred.",
                           {New Interval("mg/dL", "700-1600"),
                            New Interval("g/L", "7-16")}))
        Add(result, "0066|0335",
            New Definition("Immunoglobulin M (IgM)", "mg/dL|g/L", "003544",
                           "Blood/serum; packaged for adults only. Pediatric intervals are not inferred.",
                           {New Interval("mg/dL", "40-230"),
                            New Interval("g/L", "0.4-2.3")}))
        ' Only one unit is offered here, so Describe returns an empty string for any other unit,
        ' and Seed matches only fields labelled "mg/dL".
        Add(result, "0067|0334",
            New Definition("Immunoglobulin A (IgA)", "mg/dL", "003544",
                           "Blood/serum; packaged for adults only. Pediatric intervals are not inferred.",
                           {New Interval("mg/dL", "103-501")}))
        ' A single unit and a single interval per definition are enough to pass the constructor's
        ' validation.
        Add(result, "0081",
            New Definition("Ammonia", "umol/L", "003506",
                           "Adult blood ammonia; collection and prompt processing affect the result.",
                           {New Interval("umol/L", "10.7-32")}))
        Add(result, "0121",
            New Definition("Serum folate", "ng/mL|nmol/L", "003686",
                           "Blood/serum; packaged for adults only. Pediatric intervals are not inferred. Serum folate only, not red-cell folate.",
                           {New Interval("ng/mL", "2.7-17.0"),
                            New Interval("nmol/L", "6.12-38.52")}))
        Add(result, "0172",
            New Definition("Vitamin B12", "pg/mL|pmol/L", "003705",
                           "Blood/serum; packaged for adults only. Pediatric intervals are not inferred.",
                           {New Interval("pg/mL", "299-1054"),
                            New Interval("pmol/L", "219-773")}))
        Add(result, "0036|0182",
            New Definition("Carbamazepine, total", "mcg/mL|umol/L", "003430",
                           "Adult total drug concentration; therapeutic target, not a healthy-population interval. Interpret with dosing/sample timing.",
                           {New Interval("mcg/mL", "Therapeutic: 4-12"),
                            New Interval("umol/L", "Therapeutic: 17-51")}))
        Add(result, "0098|0183",
            New Definition("Valproic acid, total", "mcg/mL|umol/L", "003430",
                           "Adult total drug concentration; therapeutic target, not a healthy-population interval. Not free valproate.",
                           {New Interval("mcg/mL", "Therapeutic: 50-100"),
                            New Interval("umol/L", "Therapeutic: 347-693")}))
        ' Both units carry identical text. Seed still matches only fields labelled with the first
        ' unit, "mmol/L".
        Add(result, "0149",
            New Definition("Lithium", "mmol/L|mEq/L", "003430",
                           "Adults; therapeutic target for a sample taken 12 hours after the dose. Not a toxicity threshold.",
                           {New Interval("mmol/L", "Therapeutic (12 h post-dose): 0.5-1.2"),
                            New Interval("mEq/L", "Therapeutic (12 h post-dose): 0.5-1.2")}))
        ' The male intervals use the default age of 18+. The female intervals keep their
        ' categories inside the text, so no age split is stored.
        Add(result, "0120|0315",
            New Definition("Estradiol (E2)", "pg/mL|pmol/L", "003711",
                           "Adults; female categories are labelled, not selected by age. Pregnancy requires a gestation-specific interval.",
                           {New Interval("pg/mL", "10-50", "M"),
                            New Interval("pmol/L", "36.7-183.6", "M"),
                            New Interval("pg/mL",
                                    "Nonpregnant premenopausal: 30-400; postmenopausal: 0-30", "F"),
                            New Interval("pmol/L",
                                    "Nonpregnant premenopausal: 110-1468.4; postmenopausal: 0-110",
                                    "F")}))
        ' The male interval overrides the default start age of 18 with 19 and stays open-ended.
        ' The female interval keeps the default of 18+.
        Add(result, "0143",
            New Definition("Luteinizing hormone (LH)", "IU/L", "003708",
                           "Male: older than 18 years. Adult female categories; cycle-related variation is not an age rule.",
                           {New Interval("IU/L", "1.8-8.6", "M", 19),
                            New Interval("IU/L",
                                    "Premenopausal: 5-25 (mid-cycle may be higher); postmenopausal: 7.7-58.5",
                                    "F")}))
        Add(result, "0125",
            New Definition("Follicle-stimulating hormone (FSH)", "mIU/mL", "003710",
                           "Adults; female menstruating/menopausal categories remain labelled. No numeric age is used to infer puberty or menopause.",
                           {New Interval("mIU/mL", "1.5-12.4", "M"),
                            New Interval("mIU/mL",
                                    "Menstruating: 4.7-21.5; postmenopausal: 25.8-134.8", "F")}))
        Add(result, "0145",
            New Definition("Prolactin", "ng/mL", "003718",
                           "Adults; pregnancy is not inferred. Female reference lists both categories.",
                           {New Interval("ng/mL", "<20", "M"),
                            New Interval("ng/mL",
                                    "Nonpregnant: <25; pregnant: <500", "F")}))
        ' Age bands are stored as numbers: 17 to 50 inclusive, then 51 with no upper bound, for
        ' each sex and unit. Describe renders the first band as "M; age 17-50: 249-836 ng/dL".
        Add(result, "0147",
            New Definition("Testosterone, total", "ng/dL|nmol/L", "003707",
                           "Total testosterone; morning sampling preferred. Published sex/age bands, not free testosterone.",
                           {New Interval("ng/dL", "249-836", "M", 17, toValue:=50),
                            New Interval("ng/dL", "193-740", "M", 51),
                            New Interval("ng/dL", "8.4-48.1", "F", 17, toValue:=50),
                            New Interval("ng/dL", "2.9-40.1", "F", 51),
                            New Interval("nmol/L", "8.6-29.0", "M", 17, toValue:=50),
                            New Interval("nmol/L", "6.7-25.7", "M", 51),
                            New Interval("nmol/L", "0.3-1.7", "F", 17, toValue:=50),
                            New Interval("nmol/L", "0.1-1.4", "F", 51)}))
        ' Passing fromValue:=20 raises AgeFrom for both units, and the sex stays unset.
        Add(result, "0126",
            New Definition("Triiodothyronine (T3), total", "ng/dL|nmol/L", "003687",
                           "Age 20+; younger patients need age-specific intervals. Total T3 is distinct from free T3.",
                           {New Interval("ng/dL", "78-158", fromValue:=20),
                            New Interval("nmol/L", "1.2-2.4", fromValue:=20)}))
        ' The default unit is "pmol/L", so Seed only fills fields with that label, but it inserts
        ' both unit rows for each of them.
        Add(result, "0129",
            New Definition("Triiodothyronine (T3), free", "pmol/L|pg/mL", "003687",
                           "Age 20+. Source free-T3 210-440 pg/dL is expressed as 2.10-4.40 pg/mL (divide by 100); patient values are never converted.",
                           {New Interval("pmol/L", "3.2-6.8", fromValue:=20),
                            New Interval("pg/mL", "2.10-4.40", fromValue:=20)}))
        Add(result, "0130",
            New Definition("Thyroxine (T4), free", "pmol/L|ng/dL", "003517",
                           "Adult general example; pregnancy can affect results and requires a pregnancy-specific interval.",
                           {New Interval("pmol/L", "Nonpregnant adult: 10.3-24.5"),
                            New Interval("ng/dL", "Nonpregnant adult: 0.8-1.9")}))
        Add(result, "0116",
            New Definition("Cortisol", "mcg/dL|nmol/L", "003693",
                           "Adult basal 08:00 sample only. Not an afternoon, stimulation or suppression interval; timing stays visible in the reference.",
                           {New Interval("mcg/dL", "08:00 basal sample only: 5-25"),
                            New Interval("nmol/L", "08:00 basal sample only: 138-690")}))
        ' The caller stores this dictionary in a ReadOnly shared field. Nothing in the class
        ' modifies it after Build returns.
        Return result
    End Function

    ''' <summary>
    ''' Runs entirely on the caller's connection and transaction. Because the query skips any field
    ''' that already has a reference range row, running Seed again does not duplicate ranges that
    ''' are already there.
    ''' </summary>
    Friend Shared Sub Seed(connection As SqlClient.SqlConnection,
                            tx As SqlClient.SqlTransaction,
                            user As Long)
        For Each item As KeyValuePair(Of String, Definition) In Catalog
            ' Reverses Find's key format: a key without "|" becomes field key "VALUE", and
            ' "source|NEUT" becomes source "source" with field key "NEUT".
            Dim parts As String() = item.Key.Split("|"c)
            Dim sourceKey As String = parts(0)
            Dim fieldKey As String = If(parts.Length > 1, parts(1), "VALUE")
            ' The ids are collected first and inserted only after the reader is disposed, because
            ' a SqlConnection allows one open data reader at a time unless multiple active result
            ' sets are enabled.
            Dim ids As New List(Of Long)()
            ' The query selects numeric fields of active, non-deleted templates mapped to this
            ' source key, with a matching field key, no EditUser on the template or the field, and
            ' a unit label equal to the definition's default unit. UPDLOCK with HOLDLOCK keeps
            ' key-range locks on the probed ranges until the transaction ends, so another
            ' transaction cannot add ranges for those fields between this check and the inserts.
            Using c As New SqlClient.SqlCommand(
                "SELECT f.IDNumber FROM dbo.TblHospitalTemplateMap m " &
                "JOIN dbo.TblLabResultTemplate t ON t.IDNumber=m.TargetID " &
                "JOIN dbo.TblLabResultTemplateField f ON f.TemplateID=t.IDNumber " &
                "WHERE m.TemplateKey=@package AND m.EntityType=N'LabTemplate' AND m.SourceKey=@key " &
                "AND ISNULL(m.Del,0)=0 AND ISNULL(t.Del,0)=0 AND t.IsActive=1 AND t.EditUser IS NULL " &
                "AND f.FieldKey=@fieldKey AND f.FieldKind=N'Numeric' " &
                "AND ISNULL(f.Del,0)=0 AND f.EditUser IS NULL " &
                "AND f.UnitLabel=@unit AND NOT EXISTS(" &
                "SELECT 1 FROM dbo.TblLabReferenceRange r WITH(UPDLOCK,HOLDLOCK) " &
                "WHERE r.TemplateFieldID=f.IDNumber)",
                connection, tx)
                ' A fixed package key ties the lookup to one template mapping set, separate from
                ' this class's Version constant.
                c.Parameters.Add("@package", SqlDbType.NVarChar, 80).Value = "LabDefaults2026-09"
                c.Parameters.Add("@key", SqlDbType.NVarChar, 200).Value = sourceKey
                c.Parameters.Add("@fieldKey", SqlDbType.NVarChar, 50).Value = fieldKey
                ' Only the first unit option is matched, yet InsertReferences writes every
                ' interval. An HbA1c field labelled "%" therefore receives both the "%" and the
                ' "mmol/mol" rows.
                c.Parameters.Add("@unit", SqlDbType.NVarChar, 50).Value = item.Value.DefaultUnit
                Using r = c.ExecuteReader()
                    While r.Read()
                        ids.Add(r.GetInt64(0))
                    End While
                End Using
            End Using
            For Each fieldId As Long In ids
                InsertReferences(connection, tx, fieldId,
                                 item.Value, user)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes one TblLabReferenceRange row per interval, in declaration order, with no check for
    ''' existing rows; Seed's query does that filtering. The caller's transaction decides whether
    ''' the rows commit or roll back together.
    ''' </summary>
    Friend Shared Sub InsertReferences(connection As SqlClient.SqlConnection,
                                       tx As SqlClient.SqlTransaction,
                                       fieldId As Long,
                                       definition As Definition,
                                       user As Long)
        For Each r As Interval In definition.References
            ' SaveDate and SaveTime are both taken from the server clock by splitting GETDATE into
            ' a date and a time(7), and Del starts at 0.
            Using c As New SqlClient.SqlCommand(
                "INSERT dbo.TblLabReferenceRange" &
                "(TemplateFieldID,Sex,AgeFrom,AgeTo,UnitLabel,ExpectedText,SaveUser,SaveDate,SaveTime,Del) " &
                "VALUES(@field,@sex,@from,@to,@unit,@text,@user," &
                "CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)",
                connection, tx)
                c.Parameters.Add("@field", SqlDbType.BigInt).Value = fieldId
                ' An interval with no sex becomes NULL, the same case Describe shows as "All
                ' sexes".
                c.Parameters.Add("@sex", SqlDbType.NVarChar, 10).Value =
                    If(r.Sex Is Nothing, CObj(DBNull.Value), r.Sex)
                ' AgeFrom is never null because Interval defaults it to 18.
                c.Parameters.Add("@from", SqlDbType.Int).Value = r.AgeFrom
                c.Parameters.Add("@to", SqlDbType.Int).Value =
                    If(r.AgeTo Is Nothing, CObj(DBNull.Value), r.AgeTo)
                c.Parameters.Add("@unit", SqlDbType.NVarChar, 50).Value = r.Unit
                ' The parameter size of 500 matches the length limit that the Definition
                ' constructor enforces on Expected.
                c.Parameters.Add("@text", SqlDbType.NVarChar, 500).Value = r.Expected
                c.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                c.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' An immutable interval. A null Sex means all sexes, AgeFrom defaults to 18, and a null AgeTo
    ''' means there is no upper age.
    ''' </summary>
    Public NotInheritable Class Interval
        Public ReadOnly Unit As String
        Public ReadOnly Expected As String
        Public ReadOnly Sex As String
        Public ReadOnly AgeFrom As Integer
        Public ReadOnly AgeTo As Integer?

        Public Sub New(unitValue As String,
                       expectedValue As String,
                       Optional sexValue As String = Nothing,
                       Optional fromValue As Integer = 18,
                       Optional toValue As Integer? = Nothing)
            Unit = unitValue
            Expected = expectedValue
            Sex = sexValue
            AgeFrom = fromValue
            AgeTo = toValue
        End Sub

        ''' <summary>
        ''' New Interval("mg/dL", "8.8-10.3") renders as "All sexes; age 18+: 8.8-10.3 mg/dL". With
        ''' sex "M", from 17 and to 50 it renders as "M; age 17-50: …".
        ''' </summary>
        Public Function Describe() As String
            Return (If(Sex, "All sexes")) & "; age " &
                   AgeFrom.ToString(CultureInfo.InvariantCulture) &
                   If(AgeTo Is Nothing, "+", "-" &
                      AgeTo.GetValueOrDefault.
                          ToString(CultureInfo.InvariantCulture)) &
                   ": " & Expected & " " & Unit
        End Function
    End Class

    ''' <summary>
    ''' Bundles a caption, the allowed units, a source link, applicability notes and the intervals.
    ''' The constructor rejects inconsistent data.
    ''' </summary>
    Public NotInheritable Class Definition
        Public ReadOnly Caption As String
        Public ReadOnly UnitOptions As String
        Public ReadOnly SourceUrl As String
        Public ReadOnly Applicability As String
        Public ReadOnly References As ObjectModel.ReadOnlyCollection(Of Interval)

        ''' <summary>
        ''' The article code is placed into the source link path and a fixed sentence is appended to
        ''' the notes. Because ranges is a ParamArray, callers can pass an array or separate
        ''' intervals.
        ''' </summary>
        Public Sub New(captionValue As String,
                       units As String,
                       article As String,
                       notes As String,
                       ParamArray ranges As Interval())
            Caption = captionValue
            UnitOptions = units
            SourceUrl = "https://medlineplus.gov/ency/article/" & article & ".htm"
            Applicability = notes & " General published example; verify local method. Not a Mindray interval."
            ' Array.AsReadOnly wraps the caller's array instead of copying it, so the array must
            ' not change afterwards.
            References = Array.AsReadOnly(ranges)
            ' Throws when there are no intervals, when any Expected text is empty or longer than
            ' 500 characters, or when any interval's unit is not one of the "|"-separated
            ' UnitOptions under ordinal comparison.
            If ranges.Length = 0 OrElse ranges.Any(Function(r) r.Expected.Length = 0 OrElse r.Expected.Length > 500 OrElse Not units.Split("|"c).Contains(r.Unit, StringComparer.Ordinal)) Then
                Throw New InvalidOperationException("Invalid reviewed laboratory definition: " & captionValue)
            End If
        End Sub

        ''' <summary>
        ''' Returns the first listed unit, so "mg/dL|mmol/L" gives "mg/dL". Seed uses it to choose
        ''' which template fields receive this definition.
        ''' </summary>
        Public ReadOnly Property DefaultUnit As String
            Get
                Return UnitOptions.Split("|"c)(0)
            End Get
        End Property

        ''' <summary>
        ''' Joins the descriptions of intervals whose unit equals the argument with newlines, in
        ''' declaration order, and returns an empty string when none match. For estradiol, "pg/mL"
        ''' yields the "M; age 18+: 10-50 pg/mL" line followed by the female line.
        ''' </summary>
        Public Function Describe(unit As String) As String
            Return String.Join(Environment.NewLine,
                References.Where(Function(r As Interval) r.Unit = unit).Select(Function(r As Interval) r.Describe()))
        End Function
    End Class
End Class
