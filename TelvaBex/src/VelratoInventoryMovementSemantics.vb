' Maps document type numbers to how their stock lines move, and turns that into report quantities
' with a direction label, or into a SQL expression for signed quantity. A shared table is built
' once by BuildEntries when the class is first used, and GetEntry reads it, returning a fresh
' Unknown entry for unlisted types. ResolveQuantities chooses which side gets a quantity from that
' entry's direction. BuildSignedQuantitySql writes its own type lists straight into SQL instead of
' reading the table.
Imports System.Globalization

''' <summary>
''' Central inventory movement semantics for stock moves, balances, card, and reports.
''' </summary>
Public NotInheritable Class VelratoInventoryMovementSemantics

    ''' <summary>
    ''' Filled once during type initialization and only read afterwards.
    ''' </summary>
    Private Shared ReadOnly _entries As Dictionary(Of Integer, SilaInventoryMovementSemanticsEntry) = BuildEntries()

    ''' <summary>
    ''' The same four numbers are marked Excluded in BuildEntries, so a change to either list needs
    ''' the same change in the other.
    ''' </summary>
    Private Shared ReadOnly _excludedDocumentTypes() As Integer = {
        5,  ' temp sales
        13, ' temp purchase
        17, ' supply order
        18  ' purchase order
    }

    ''' <summary>
    ''' The private constructor prevents instances, since every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function GetEntry(ByVal canonicalDocumentType As Integer) As SilaInventoryMovementSemanticsEntry
        If _entries.ContainsKey(canonicalDocumentType) Then Return _entries(canonicalDocumentType)

        ' A type missing from the table, such as 24, gets a new entry with direction Unknown and
        ' IncludeInReport True, so it still shows in reports and reaches the unclassified branch
        ' of ResolveQuantities.
        Return New SilaInventoryMovementSemanticsEntry() With {
            .CanonicalDocumentType = canonicalDocumentType,
            .DisplayName = canonicalDocumentType.ToString(CultureInfo.InvariantCulture),
            .DirectionKind = SilaInventoryMovementDirectionKind.Unknown,
            .IncludeInReport = True,
            .Notes = "unknown_document_type"
        }
    End Function

    Public Shared Function GetExcludedDocumentTypesSqlList() As String
        ' For the current array this yields "5, 13, 17, 18"; invariant culture keeps the digits
        ' independent of the thread culture.
        Return String.Join(", ", Array.ConvertAll(_excludedDocumentTypes, Function(value As Integer) value.ToString(CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>Resolve report quantities for a movement.</summary>
    Public Shared Function ResolveQuantities(ByVal canonicalDocumentType As Integer,
                                             ByVal quantityBase As Decimal,
                                             ByVal incomingRaw As Decimal,
                                             ByVal outgoingRaw As Decimal,
                                             ByVal isProductionRow As Boolean) As SilaInventoryMovementResolvedQuantities

        Dim result As New SilaInventoryMovementResolvedQuantities()
        Dim directionKind = GetEntry(canonicalDocumentType).DirectionKind

        Select Case directionKind
            Case SilaInventoryMovementDirectionKind.Incoming
                ' Example: a purchase (type 2) with incomingRaw 0 and quantityBase 5 reports 5
                ' incoming, because the raw value is not positive.
                result.IncomingQuantity = PreferPositive(incomingRaw, quantityBase)
                result.DirectionLabel = "وارد"

            Case SilaInventoryMovementDirectionKind.Outgoing
                result.OutgoingQuantity = PreferPositive(outgoingRaw, quantityBase)
                result.DirectionLabel = "صادر"

            Case SilaInventoryMovementDirectionKind.Mixed
                ' Type 14 is split per row: the produced row counts as incoming and material rows
                ' as outgoing, each with the same fallback to quantityBase.
                If canonicalDocumentType = 14 Then
                    If isProductionRow Then
                        result.IncomingQuantity = PreferPositive(incomingRaw, quantityBase)
                        result.DirectionLabel = "تصنيع - منتج"
                    Else
                        result.OutgoingQuantity = PreferPositive(outgoingRaw, quantityBase)
                        result.DirectionLabel = "تصنيع - مواد"
                    End If
                Else
                    ' Other mixed types (7 and 10) keep both raw sides clamped at zero and ignore
                    ' quantityBase; incomingRaw 3 with outgoingRaw -2 gives 3 in and 0 out.
                    result.IncomingQuantity = Math.Max(0D, incomingRaw)
                    result.OutgoingQuantity = Math.Max(0D, outgoingRaw)
                    result.DirectionLabel = "تسوية"
                End If

            Case SilaInventoryMovementDirectionKind.Excluded
                ' Excluded types get a label but have no quantity assigned.
                result.DirectionLabel = "مستبعد"

            Case Else
                ' Raw sides are used if either is positive; otherwise a positive quantityBase
                ' counts as incoming, and if all three are non-positive no quantity is set.
                If incomingRaw > 0D OrElse outgoingRaw > 0D Then
                    result.IncomingQuantity = Math.Max(0D, incomingRaw)
                    result.OutgoingQuantity = Math.Max(0D, outgoingRaw)
                ElseIf quantityBase > 0D Then
                    result.IncomingQuantity = quantityBase
                End If
                result.DirectionLabel = "غير مصنف"
        End Select

        Return result
    End Function

    ''' <summary>Existing signed quantity rule used by stock summary/detail reports.</summary>
    Public Shared Function BuildSignedQuantitySql(ByVal sheetAlias As String, ByVal lineAlias As String) As String
        ' The If turns a Nothing alias into an empty string, so Trim is never called on Nothing.
        Dim safeSheet = If(sheetAlias, "").Trim()
        Dim safeLine = If(lineAlias, "").Trim()

        ' Incoming types yield a positive value and outgoing types a negative one. NULLIF turns a
        ' zero KmiaShra or KmiaPay into NULL so ISNULL falls back to Kmia; for example, a sales
        ' line with KmiaPay 0 and Kmia 4 gives -4. Types 7, 10 and 24 net KmiaShra minus KmiaPay,
        ' and every other type, including the excluded ones, gives 0.
        Return "CASE " &
               "WHEN " & safeSheet & ".DocumentType IN (2, 3, 6, 16) THEN ISNULL(NULLIF(" & safeLine & ".KmiaShra, 0), ISNULL(" & safeLine & ".Kmia, 0)) " &
               "WHEN " & safeSheet & ".DocumentType IN (1, 4, 15) THEN -ISNULL(NULLIF(" & safeLine & ".KmiaPay, 0), ISNULL(" & safeLine & ".Kmia, 0)) " &
               "WHEN " & safeSheet & ".DocumentType = 14 AND ISNULL(" & safeLine & ".IsEntajRow, 0) = 1 THEN ISNULL(NULLIF(" & safeLine & ".KmiaShra, 0), ISNULL(" & safeLine & ".Kmia, 0)) " &
               "WHEN " & safeSheet & ".DocumentType = 14 AND ISNULL(" & safeLine & ".IsEntajRow, 0) = 0 THEN -ISNULL(NULLIF(" & safeLine & ".KmiaPay, 0), ISNULL(" & safeLine & ".Kmia, 0)) " &
               "WHEN " & safeSheet & ".DocumentType IN (7, 10, 24) THEN ISNULL(" & safeLine & ".KmiaShra, 0) - ISNULL(" & safeLine & ".KmiaPay, 0) " &
               "ELSE 0 END"
    End Function

    Private Shared Function PreferPositive(ByVal primaryValue As Decimal, ByVal fallbackValue As Decimal) As Decimal
        ' Returns the first positive value of the two, or 0 when neither is positive, so a
        ' negative input never passes through.
        If primaryValue > 0D Then Return primaryValue
        If fallbackValue > 0D Then Return fallbackValue
        Return 0D
    End Function

    Private Shared Function BuildEntries() As Dictionary(Of Integer, SilaInventoryMovementSemanticsEntry)
        Dim result As New Dictionary(Of Integer, SilaInventoryMovementSemanticsEntry)()

        ' Only these fourteen types are listed; 8, 9, 11, 12 and any other number fall back to the
        ' Unknown entry built in GetEntry.
        AddEntry(result, 1, "فاتورة مبيعات", SilaInventoryMovementDirectionKind.Outgoing, True, "Sales invoice reduces stock.")
        AddEntry(result, 2, "فاتورة مشتريات", SilaInventoryMovementDirectionKind.Incoming, True, "Purchase invoice increases stock.")
        AddEntry(result, 3, "فاتورة مردودات مبيعات", SilaInventoryMovementDirectionKind.Incoming, True, "Sales return restores stock.")
        AddEntry(result, 4, "فاتورة مردودات مشتريات", SilaInventoryMovementDirectionKind.Outgoing, True, "Purchase return reduces stock.")
        AddEntry(result, 5, "عرض سعر", SilaInventoryMovementDirectionKind.Excluded, False, "Temporary sales invoice is excluded from stock balance.")
        AddEntry(result, 6, "مخزون أول المدة", SilaInventoryMovementDirectionKind.Incoming, True, "Opening stock is incoming.")
        AddEntry(result, 7, "تسوية جردية", SilaInventoryMovementDirectionKind.Mixed, True, "Inventory count can add or subtract stock.")
        AddEntry(result, 10, "مذكرة مخزون", SilaInventoryMovementDirectionKind.Mixed, True, "Stock memo can add or subtract stock.")
        AddEntry(result, 13, "طلب شراء", SilaInventoryMovementDirectionKind.Excluded, False, "Temporary purchase invoice is excluded from stock balance.")
        AddEntry(result, 14, "فاتورة تصنيع", SilaInventoryMovementDirectionKind.Mixed, True, "Manufacturing consumes materials and receives the produced item row.")
        AddEntry(result, 15, "إذن صرف", SilaInventoryMovementDirectionKind.Outgoing, True, "Material issue reduces stock.")
        AddEntry(result, 16, "إذن استلام", SilaInventoryMovementDirectionKind.Incoming, True, "Material receipt increases stock.")
        AddEntry(result, 17, "أمر بيع", SilaInventoryMovementDirectionKind.Excluded, False, "Supply order is excluded from stock balance.")
        AddEntry(result, 18, "أمر شراء", SilaInventoryMovementDirectionKind.Excluded, False, "Purchase order is excluded from stock balance.")

        Return result
    End Function

    Private Shared Sub AddEntry(ByVal target As IDictionary(Of Integer, SilaInventoryMovementSemanticsEntry),
                                ByVal canonicalDocumentType As Integer,
                                ByVal displayName As String,
                                ByVal directionKind As SilaInventoryMovementDirectionKind,
                                ByVal includeInReport As Boolean,
                                ByVal notes As String)
        ' The entry is assigned by key rather than with Add, so a repeated type replaces the
        ' earlier entry instead of throwing.
        target(canonicalDocumentType) = New SilaInventoryMovementSemanticsEntry() With {
            .CanonicalDocumentType = canonicalDocumentType,
            .DisplayName = displayName,
            .DirectionKind = directionKind,
            .IncludeInReport = includeInReport,
            .Notes = notes
        }
    End Sub

End Class
