' Data carriers for creating and updating items and for reporting the outcome. The request types
' carry item fields, optional filter group and classification IDs or names, extra column values,
' and a BeforeCommit callback that receives the connection, the transaction and a Long. The result
' types carry a status or success flag, the resulting IDs and message texts.
' VelratoItemCreationResult's Saved and Failure factories build its success and failure forms,
' turning null strings into empty ones.
Option Strict On

Imports System.Data.SqlClient

Public NotInheritable Class VelratoItemCreationRequest

    Public Property ItemName As String = ""
    Public Property ItemCode As String = ""
    Public Property SeriesID As Long?
    Public Property ItemCategoryID As Long?
    Public Property CategoryCode As String = ""
    Public Property CategoryName As String = ""
    Public Property ItemFilterGroupID As Long?
    Public Property ItemFilterGroupName As String = ""
    Public Property ItemFilterClassificationID As Long?
    Public Property ItemFilterClassificationName As String = ""
    Public Property IsApprovedSystemGenerated As Boolean
    Public Property UnitName As String = ""
    Public Property Barcode As String = ""
    Public Property UnitSalePrice As Decimal
    Public Property SaveUser As Long
    ''' <summary>
    ''' The dictionary compares keys case-insensitively, so "Name" and "name" are the same entry.
    ''' Assigning a different dictionary to this property drops that behavior.
    ''' </summary>
    Public Property AdditionalItemValues As IDictionary(Of String, Object) =
        New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public Property BeforeCommit As Action(Of SqlConnection, SqlTransaction, Long)
    ''' <summary>
    ''' Both collections start empty rather than Nothing, so callers can add to them directly.
    ''' </summary>
    Public Property AdditionalUnits As List(Of VelratoItemUnitRequest) = New List(Of VelratoItemUnitRequest)()
    Public Property AdditionalBarcodes As List(Of String) = New List(Of String)()
    Public Property CheckBarcodeUniqueness As Boolean

End Class

Public NotInheritable Class VelratoItemUnitRequest

    Public Property UnitName As String = ""
    Public Property UnitKmia As Decimal
    Public Property UnitSar As Decimal
    Public Property Barcode As String = ""

End Class

Public NotInheritable Class VelratoItemUpdateRequest

    Public Property ItemID As Long
    Public Property ItemFilterGroupID As Long?
    Public Property ItemFilterGroupName As String = ""
    Public Property ItemFilterClassificationID As Long?
    Public Property ItemFilterClassificationName As String = ""
    Public Property AllowInactiveFilterDimensions As Boolean
    Public Property SaveUser As Long
    Public Property ItemValues As IDictionary(Of String, Object) =
        New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public Property BeforeCommit As Action(Of SqlConnection, SqlTransaction, Long)

End Class

Public NotInheritable Class VelratoItemUpdateResult

    Public Property Succeeded As Boolean
    Public Property ItemID As Long
    Public Property ItemFilterGroupID As Long?
    Public Property ItemFilterClassificationID As Long?
    Public Property UserMessage As String
    Public Property Diagnostic As String

End Class

Public NotInheritable Class VelratoItemCreationResult

    Public Property Status As SilaItemCreationStatus
    Public Property ItemID As Long
    Public Property UnitID As Long
    Public Property ItemCode As String
    Public Property ItemCategoryID As Long?
    Public Property ItemFilterGroupID As Long?
    Public Property ItemFilterClassificationID As Long?
    Public Property MessageCode As String
    Public Property UserMessage As String
    Public Property Diagnostic As String

    ''' <summary>
    ''' True only when Status is Success; every other status counts as failure.
    ''' </summary>
    Public ReadOnly Property IsSuccess As Boolean
        Get
            Return Status = SilaItemCreationStatus.Success
        End Get
    End Property

    ''' <summary>
    ''' Saved sets MessageCode to "ITEM_CREATED" and UserMessage to an empty string, and leaves
    ''' Diagnostic as Nothing. A Nothing itemCode becomes an empty string.
    ''' </summary>
    Public Shared Function Saved(itemID As Long,
                                 unitID As Long,
                                 itemCode As String,
                                 categoryID As Long?,
                                 Optional filterGroupID As Long? = Nothing,
                                 Optional filterClassificationID As Long? = Nothing) As VelratoItemCreationResult
        Return New VelratoItemCreationResult() With {
            .Status = SilaItemCreationStatus.Success,
            .ItemID = itemID,
            .UnitID = unitID,
            .ItemCode = If(itemCode, ""),
            .ItemCategoryID = categoryID,
            .ItemFilterGroupID = filterGroupID,
            .ItemFilterClassificationID = filterClassificationID,
            .MessageCode = "ITEM_CREATED",
            .UserMessage = ""
        }
    End Function

    ''' <summary>
    ''' Failure leaves ItemID and UnitID at 0 and ItemCode and the optional IDs unset. Only status
    ''' and the three texts are filled, with Nothing turned into an empty string.
    ''' </summary>
    Public Shared Function Failure(status As SilaItemCreationStatus,
                                   messageCode As String,
                                   userMessage As String,
                                   Optional diagnostic As String = "") As VelratoItemCreationResult
        Return New VelratoItemCreationResult() With {
            .Status = status,
            .MessageCode = If(messageCode, ""),
            .UserMessage = If(userMessage, ""),
            .Diagnostic = If(diagnostic, "")
        }
    End Function

End Class
