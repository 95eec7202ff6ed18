' Checks that Sec_Ref formats a TimeSpan by joining its non-zero parts, and that its key check
' reports this key and phase as not valid with feature 0 off.
Imports DorteNex

Public Class SecRefTests
    <Fact>
    Public Sub FormatTimeSpanJoinsNonZeroParts()
        ' Zero parts are dropped: one day, two hours, no minutes and five seconds give three
        ' parts.
        Assert.Equal("1 days, 2 hours, 5 seconds", Sec_Ref.FormatTimeSpan(New TimeSpan(1, 2, 0, 5)))
        Assert.Equal("", Sec_Ref.FormatTimeSpan(TimeSpan.Zero))
        ' With False passed, the zero seconds part is kept, while the zero days and hours still
        ' are not shown.
        Assert.Equal("3 minutes, 0 seconds", Sec_Ref.FormatTimeSpan(New TimeSpan(0, 3, 0), False))
    End Sub

    <Fact>
    Public Sub LicenceKeyCheckAcceptsNoKey()
        ' validate is reached through the type, so these values stay set for any later test.
        Sec_Ref.validate.Key = "AAAAA-BBBBB-CCCCC-DDDDD"
        Sec_Ref.validate.secretPhase = "phase"
        Assert.False(Sec_Ref.validate.IsValid)
        Assert.False(Sec_Ref.validate.Features(0))
    End Sub
End Class
