Imports TelvaBex

Public Class ProgramRulesTests
    <Fact>
    Public Sub ReferencePolicyShippedWithTheProgramKeepsSecretsOut()
        Dim policy = VelratoReferencePolicy.Load()
        Assert.Equal({"dbo"}, policy.CloneSchemas.ToArray())
        Assert.NotNull(policy.SecretReason("dbo", "TblUser", "UserPassword"))
        Assert.True(policy.LooksSecret("ApiToken"))
        Assert.False(policy.LooksSecret("ItemName"))
    End Sub

    <Fact>
    Public Sub CrmDealNeedsQualificationToBeWonAndAReasonToBeLost()
        Dim won As New Dictionary(Of String, Object) From {{"StageId", 1L}, {"Status", "Won"}, {"Agreement", "signed"}, {"IsQualified", False}}
        Assert.Throws(Of ArgumentException)(Sub() SilaCrmRules.ValidateDeal(won))
        won("IsQualified") = True
        SilaCrmRules.ValidateDeal(won)
        Dim lost As New Dictionary(Of String, Object) From {{"StageId", 1L}, {"Status", "Lost"}}
        Assert.Throws(Of ArgumentException)(Sub() SilaCrmRules.ValidateDeal(lost))
    End Sub

    <Fact>
    Public Sub PatientAgeReadsYearsDotMonths()
        Dim months As Integer
        Assert.True(VelratoPatientAge.TryParseInput("36.3", months))
        Assert.Equal(435, months)
        Assert.False(VelratoPatientAge.TryParseInput("36.30", months))
        Assert.False(VelratoPatientAge.TryParseInput("-2", months))
    End Sub

    <Fact>
    Public Sub LabSampleScannedWithLeadingZerosIsItsFiveDigitAccession()
        Dim key = LabResultService.ParseSampleKey("0000015")
        Assert.Equal(LabSampleKeyKind.Legacy, key.Kind)
        Assert.Equal("00015", key.Text)
    End Sub

    <Fact>
    Public Sub InvoiceGiftCountIsFullStepsTimesGiftsPerStep()
        ' Two gifts for every three sold: 7 sold are two full steps, so four gifts.
        Dim gifts = GetType(FrmFatora).GetMethod("GiftQuantity", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Assert.Equal(4, CInt(gifts.Invoke(Nothing, New Object() {7D, 3D, 2D})))
    End Sub
End Class
