''' <summary>
''' نطاق عرض آمن لحساب المستخدم.
''' </summary>
Public NotInheritable Class SilaWorkspaceDataScope
    Public Property UserNo As Long = -1
    Public Property ShowAllDocument As Boolean
    Public Property ShowAllTree As Boolean
    Public Property TreeCostID As Long
    Public Property StoreID As Long
    Public Property CanChangeStore As Boolean
    Public Property CanViewAmounts As Boolean
    Public Property AllowAllSheets As Boolean
    Public Property AllowedSheetIDs As New HashSet(Of Long)()
    Public Property SheetReadFailed As Boolean

    ''' <summary>
    ''' Ids of zero or below are always rejected, even when AllowAllSheets is True. For example,
    ''' IsSheetAllowed(0) is False in every scope, while IsSheetAllowed(5) is True only if
    ''' AllowAllSheets is set or 5 is in AllowedSheetIDs.
    ''' </summary>
    Public Function IsSheetAllowed(sheetID As Long) As Boolean
        If sheetID <= 0 Then Return False
        Return AllowAllSheets OrElse AllowedSheetIDs.Contains(sheetID)
    End Function

    ''' <summary>
    ''' Copies the allowed ids into a new HashSet, so adding or removing ids on the clone leaves
    ''' this scope's set unchanged; every other member is a Long or Boolean copied by value.
    ''' </summary>
    Public Function Clone() As SilaWorkspaceDataScope
        Return New SilaWorkspaceDataScope() With {
            .UserNo = UserNo,
            .ShowAllDocument = ShowAllDocument,
            .ShowAllTree = ShowAllTree,
            .TreeCostID = TreeCostID,
            .StoreID = StoreID,
            .CanChangeStore = CanChangeStore,
            .CanViewAmounts = CanViewAmounts,
            .AllowAllSheets = AllowAllSheets,
            .AllowedSheetIDs = New HashSet(Of Long)(AllowedSheetIDs),
            .SheetReadFailed = SheetReadFailed
        }
    End Function
End Class
