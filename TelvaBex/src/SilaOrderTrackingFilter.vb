Option Strict On

''' <summary>
''' The criteria by which orders are fetched.
''' </summary>
Public NotInheritable Class SilaOrderTrackingFilter

    ''' <summary>A specific order; 0 = not specific.</summary>
    Public Property SheetID As Long

    ''' <summary>True = purchase orders, False = sales orders, Nothing = either.</summary>
    Public Property PurchaseSide As Boolean?

    ''' <summary>Filtered by the order's date, FromDate–ToDate.</summary>
    Public Property FromDate As Date?
    ''' <summary>
    ''' A new filter leaves both dates as Nothing. With OrderState -1, zero SheetID, BranchID
    ''' and UserNo, a Nothing PurchaseSide and an empty SheetCondition, every default means
    ''' "everything".
    ''' </summary>
    Public Property ToDate As Date?

    ''' <summary>Order state: -1 = everything.</summary>
    Public Property OrderState As Integer = -1

    ''' <summary>Late ones only.</summary>
    Public Property LateOnly As Boolean

    ''' <summary>Branch (0 = everything).</summary>
    Public Property BranchID As Long

    ''' <summary>A specific user (0 = everything).</summary>
    Public Property UserNo As Long

    ''' <summary>A condition on the order's sheet (empty = everything).</summary>
    Public Property SheetCondition As String = String.Empty

End Class
