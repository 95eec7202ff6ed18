''' <summary>One item's plan-vs-actual variance against the deliveries
''' received under the project.</summary>
Public NotInheritable Class VelratoProjectItemVariance
    Public Property ProjectItemID As Long
    Public Property ItemNo As String = ""
    Public Property ItemName As String = ""

    ''' <summary>Total quantity planned for this item.</summary>
    Public Property Planned As Decimal

    ''' <summary>Total quantity actually delivered.</summary>
    Public Property Actual As Decimal

    ''' <summary>Actual as a percent of the planned quantity. Nothing when
    ''' there's nothing to compare against.</summary>
    Public Property Percent As Decimal?

    Public Property Status As SilaProjectItemStatus

    Public ReadOnly Property Variance As Decimal
        Get
            ' Positive means under plan and negative means over plan.
            Return Planned - Actual
        End Get
    End Property

    Public ReadOnly Property Remaining As Decimal
        Get
            ' Floored at zero, unlike Variance. For example, planned 100 and actual 120 give a
            ' Variance of -20 but a Remaining of 0.
            Return Math.Max(0D, Planned - Actual)
        End Get
    End Property

    Public ReadOnly Property StatusName As String
        Get
            Return SilaProjectItemService.StatusName(Status)
        End Get
    End Property
End Class

''' <summary>A project item that's OVER-plan — actual exceeds planned.</summary>
Public NotInheritable Class VelratoProjectItemOverPlan
    Public Property ProjectID As Long
    Public Property ProjectName As String = ""
    Public Property ProjectItemID As Long
    Public Property ItemName As String = ""
    Public Property Planned As Decimal
    Public Property Actual As Decimal

    Public ReadOnly Property Percent As Decimal
        Get
            ' A zero or negative plan returns 0 rather than dividing, since Decimal division
            ' by zero throws.
            If Planned <= 0 Then Return 0D
            ' Rounded to one decimal, with midpoints going away from zero. For example, actual
            ' 45 against planned 40 gives 112.5.
            Return Math.Round((Actual / Planned) * 100D, 1, MidpointRounding.AwayFromZero)
        End Get
    End Property
End Class

''' <summary>Outcome of a project budget check on a delivery.</summary>
Public NotInheritable Class VelratoProjectBudgetAlert
    Public Property ProjectItemID As Long
    Public Property ItemName As String = ""
    Public Property ProjectName As String = ""

    ''' <summary>Alert mode as seen at check time.</summary>
    Public Property Mode As Integer

    ''' <summary>Alert threshold percent as seen at check time.</summary>
    Public Property Threshold As Integer

    Public Property Planned As Decimal
    Public Property ActualBefore As Decimal
    Public Property ActualAfter As Decimal

    ''' <summary>True when the delivery should raise a warning.</summary>
    Public Property Warn As Boolean

    ''' <summary>True when the delivery should be blocked.</summary>
    Public Property Block As Boolean

    Public ReadOnly Property PercentAfter As Decimal
        Get
            ' Same zero-plan guard as the over-plan percent.
            If Planned <= 0 Then Return 0D
            Return Math.Round((ActualAfter / Planned) * 100D, 1, MidpointRounding.AwayFromZero)
        End Get
    End Property

    Public ReadOnly Property NeedsAttention As Boolean
        Get
            ' Either flag alone is enough to need attention.
            Return Warn OrElse Block
        End Get
    End Property

    ''' <summary>
    ''' Shared default instance with Warn and Block both False, so NeedsAttention is False for
    ''' it.
    ''' </summary>
    Public Shared ReadOnly None As New VelratoProjectBudgetAlert()

End Class
