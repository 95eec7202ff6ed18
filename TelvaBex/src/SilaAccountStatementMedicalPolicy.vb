''' <summary>
''' Decides whether an account statement may be enriched with medical data, and builds SQL
''' column-list fragments for a query that joins tables aliased a and b. CanEnrich combines the
''' request, availability and permission checks with IsReportKey. RecordColumns returns either every
''' column or a fixed explicit list. EmptyEnrichmentColumns returns enrichment-named columns that
''' are all typed NULLs.
''' </summary>
Public NotInheritable Class SilaAccountStatementMedicalPolicy

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Only these four exact keys count as report keys. Any other text returns False, and so does
    ''' Nothing, because VB compares Nothing as an empty string.
    ''' </summary>
    Public Shared Function IsReportKey(ByVal permissionKey As String) As Boolean
        Select Case permissionKey
            Case "hospital.accountreport.access",
                 "hospital.departmentsreport.access",
                 "hospital.doctorsreport.access",
                 "hospital.companiesreport.access"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function CanEnrich(ByVal requested As Boolean,
                                     ByVal hospitalAvailable As Boolean,
                                     ByVal reportKey As String,
                                     ByVal reportAllowed As Boolean) As Boolean
        ' All four conditions must hold. AndAlso stops at the first False, so the key is looked up
        ' only when enrichment was requested and the hospital source is available. For example,
        ' "hospital.doctorsreport.access" with reportAllowed False yields False.
        Return requested AndAlso hospitalAvailable AndAlso IsReportKey(reportKey) AndAlso reportAllowed
    End Function

    Public Shared Function RecordColumns(ByVal includeMedical As Boolean) As String
        ' Assumes that all three optional columns exist on table b.
        Return RecordColumns(includeMedical, True, True, True)
    End Function

    Public Shared Function RecordColumns(ByVal includeMedical As Boolean,
                                         ByVal hasProject As Boolean,
                                         ByVal hasBranch As Boolean,
                                         ByVal hasProjectItem As Boolean) As String
        ' When medical data is included, every column of the joined source is returned, and the
        ' three has-flags are ignored.
        If includeMedical Then Return "*"

        ' A missing column becomes a bigint NULL under the same name, so the result shape stays
        ' fixed. For example, hasBranch False puts "CAST(NULL AS bigint) AS BranchID" where
        ' b.BranchID would be.
        Dim projectColumn As String = If(hasProject, "b.ProjectID", "CAST(NULL AS bigint) AS ProjectID")
        Dim branchColumn As String = If(hasBranch, "b.BranchID", "CAST(NULL AS bigint) AS BranchID")
        Dim projectItemColumn As String = If(hasProjectItem, "b.ProjectItemID", "CAST(NULL AS bigint) AS ProjectItemID")
        ' SickNo, EnterNo, EiadaNo and DocNo keep their names here but always carry NULL outside
        ' the "*" branch.
        Return "a.QaidID, a.DocumentNo, a.DocumentType, a.DocumentID, a.DocumentDate, " &
               "a.SaveUser, a.QaidNote, a.SaveDate, a.SaveTime, a.Del, a.DocumentWait, " &
               "a.QaidDon, b.IDNumber, b.QaidID, b.DocumentType, b.DocumentID, b.TreeID, " &
               "b.TreeCostID, b.GarmetraAmalID, b.GarmetraAmalHarakaType, b.ma, b.da, b.Currma, " &
               "b.Currda, b.Del, b.CurrID, b.CurrSarf, b.CurrCost, b.DocumentWait, b.Note, " &
               "b.RecNote, CAST(NULL AS bigint) AS SickNo, CAST(NULL AS bigint) AS EnterNo, " &
               "CAST(NULL AS bigint) AS EiadaNo, CAST(NULL AS bigint) AS DocNo, " &
               "b.SetPoint, b.SetPointNote, " & projectColumn & ", " & branchColumn & ", " & projectItemColumn
    End Function

    Public Shared Function EmptyEnrichmentColumns() As String
        ' Every column is a typed NULL. The text ends with a comma and a space, so the query using
        ' it must place at least one more column after it.
        Return "CAST(NULL AS nvarchar(1)) AS VisitFatra, CAST(NULL AS int) AS PayMethod, " &
               "CAST(NULL AS int) AS ChPrivate, CAST(NULL AS int) AS ChCompany, " &
               "CAST(NULL AS nvarchar(1)) AS PayMethodName, CAST(NULL AS nvarchar(1)) AS PayChannelName, " &
               "CAST(NULL AS nvarchar(1)) AS SickName, CAST(NULL AS nvarchar(1)) AS EiadaName, " &
               "CAST(NULL AS nvarchar(1)) AS DocName, CAST(NULL AS nvarchar(1)) AS ComName, "
    End Function

End Class
