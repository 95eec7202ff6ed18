Public Class SilaItemJardMemoSaveResult
	Public Property SessionID As Long
	Public Property FatoraID As Long
	Public Property DocumentType As Long
	Public Property DocumentNo As String
	Public Property QaidID As Long
	Public Property LineCount As Integer
	Public Property TotalAjez As Decimal
	Public Property TotalZyada As Decimal
	Public Property TotalAjezValue As Decimal
	Public Property TotalZyadaValue As Decimal
	Public Property ApprovedWithWarning As Boolean
	Public Property ApprovalWarningText As String
	Public Property WarningMessage As String
End Class
Public Class SilaItemJardMemoSaveWarning
	Public Property ItemID As Long
	Public Property Text As String
End Class

Public Class SilaItemJardMemoBatchSaveResult
	Public Property SavedCount As Integer
	''' <summary>
	''' Read-only with an initializer, so each new result starts with an empty list that callers
	''' fill but cannot replace.
	''' </summary>
	Public ReadOnly Property Warnings As New List(Of SilaItemJardMemoSaveWarning)
End Class

Public Class SilaItemJardMemoRefreshResult
	Public Property ChangedCount As Integer
	Public Property Message As String
End Class

Public Class SilaItemJardMemoUnapproveResult
	Public Property SessionID As Long
	Public Property RemovedFatoraID As Long
	Public Property RemovedDocumentNo As String
	Public Property RemovedQaidID As Long
	Public Property AffectedItemCount As Integer
	Public Property WarningMessage As String
End Class

Public Class SilaItemJardMemoReadinessResult
	Public Property TotalCount As Integer
	Public Property CountedCount As Integer
	Public Property UncountedCount As Integer
	Public Property ShortageCount As Integer
	Public Property SurplusCount As Integer
	Public Property MatchedCount As Integer
	Public Property BalanceChangedCount As Integer
	Public Property NegativeRolledPhysicalCount As Integer
	Public Property InvalidSheetItemCount As Integer
	Public Property ZeroCostCount As Integer
	Public Property NegativeCostCount As Integer
	Public Property ZeroValueAdjustmentCount As Integer
	Public Property NegativePhysicalCount As Integer
	Public Property InvalidUnitFactorCount As Integer
	Public Property MissingExpiryCount As Integer
	Public Property ExpiryAllocationErrorCount As Integer
	Public Property LedgerBalanceErrorCount As Integer
	Public Property TotalShortage As Decimal
	Public Property TotalSurplus As Decimal
	Public Property TotalShortageValue As Decimal
	Public Property TotalSurplusValue As Decimal
	''' <summary>
	''' True if any one of five counts is above zero. None of them affects CanApprove, so a result
	''' with ZeroCostCount = 2 and every blocking count at zero has HasWarnings true and CanApprove
	''' true. LedgerBalanceErrorCount feeds neither this flag nor HasBlockingErrors.
	''' </summary>
	Public ReadOnly Property HasWarnings As Boolean
		Get
			Return ZeroCostCount > 0 OrElse ZeroValueAdjustmentCount > 0 OrElse BalanceChangedCount > 0 OrElse
				ExpiryAllocationErrorCount > 0 OrElse NegativeRolledPhysicalCount > 0
		End Get
	End Property
	''' <summary>
	''' TotalCount at zero or below also blocks, so an empty result can never be approved. Apart
	''' from that, a single non-zero count among the six listed here is enough. For example,
	''' UncountedCount = 1 makes this true even when everything else is clean.
	''' </summary>
	Public ReadOnly Property HasBlockingErrors As Boolean
		Get
			Return TotalCount <= 0 OrElse UncountedCount > 0 OrElse InvalidSheetItemCount > 0 OrElse
				NegativePhysicalCount > 0 OrElse NegativeCostCount > 0 OrElse
				InvalidUnitFactorCount > 0 OrElse MissingExpiryCount > 0
		End Get
	End Property
	''' <summary>
	''' This is exactly the negation of HasBlockingErrors. Warnings are left for the caller to show
	''' or to record through fields such as ApprovedWithWarning.
	''' </summary>
	Public ReadOnly Property CanApprove As Boolean
		Get
			Return Not HasBlockingErrors
		End Get
	End Property
End Class

Public Class SilaItemJardMemoAutoFillPreview
	Public Property RowCount As Integer
	Public Property ShortageCount As Integer
	Public Property SurplusCount As Integer
	Public Property MatchedCount As Integer
	Public Property TotalShortage As Decimal
	Public Property TotalSurplus As Decimal
	Public Property TotalShortageValue As Decimal
	Public Property TotalSurplusValue As Decimal
End Class

Public Class SilaItemJardMemoAutoFillResult
	Public Property RequestedCount As Integer
	Public Property SavedCount As Integer
	Public Property SkippedCount As Integer
	Public Property FailedCount As Integer
	''' <summary>
	''' Unlike Warnings, this list is settable, so a caller may swap it for another list. It starts
	''' empty.
	''' </summary>
	Public Property ErrorMessages As New List(Of String)
	''' <summary>
	''' As in the batch result, this is a read-only list that starts empty and is added to in place.
	''' </summary>
	Public ReadOnly Property Warnings As New List(Of SilaItemJardMemoSaveWarning)
	''' <summary>
	''' This looks only at FailedCount. Skipped rows and entries in ErrorMessages do not make it
	''' true unless FailedCount is above zero.
	''' </summary>
	Public ReadOnly Property HasFailures As Boolean
		Get
			Return FailedCount > 0
		End Get
	End Property
End Class
