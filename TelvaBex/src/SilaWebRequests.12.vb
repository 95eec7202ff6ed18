' Decides which document family a web request kind belongs to and validates an optional document
' classification level sent in a JSON body. An empty family, which ClassificationFamily returns
' for unknown kinds, makes any supplied level invalid. Failures raise SilaWebRejection with a code
' and the field name.
Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core

Partial Public NotInheritable Class SilaWebRequests

#Region "Classification"

    ' Maps a request kind to its document family; any other kind returns the empty string.
    Private Shared Function ClassificationFamily(ByVal kind As String) As String
        ' Matching is exact and case-sensitive, so "Sale.Invoice" falls through to the empty
        ' string.
        Select Case kind
            Case "sale.invoice", "sale.return", "purchase.invoice", "sale.quotation",
                 "sale.supplyorder", "purchase.return", "purchase.quotation", "purchase.order",
                 "stock.transfer", "stock.issue", "stock.receipt", "stock.opening",
                 "invoice.update", "pos.preview"
                Return LockFamilyInvoice
            Case "receipt.collection", "receipt.payment", "receipt.transfer",
                 "currency.purchase", "currency.sale", "receipt.update"
                Return LockFamilyReceipt
            Case "journal.entry", "journal.update"
                Return "journal"
            Case "financialtxn.entry", "financialtxn.update"
                Return "financialtxn"
            Case "stock.count.submit"
                Return "memo"
            Case DesktopWorkOrderCreateKind
                Return "workorder"
            Case Else
                Return ""
        End Select
    End Function

    ' Optional classification level requested in the body, checked against the user's clearance.
    Private Shared Function RequestedClassification(ByVal body As JObject, ByVal family As String, ByVal user As WebUser) As Nullable(Of SilaDocumentClassificationLevel)
        ' A missing key yields Nothing, but an explicit JSON null is a token of type Null and is
        ' rejected below.
        Dim token As JToken = body("document_classification")
        If token Is Nothing Then Return Nothing
        ' Even a well-formed level is refused when the family is empty, and a string such as "1"
        ' fails the type check.
        If family = "" OrElse token.Type <> JTokenType.Integer Then
            Throw New SilaWebRejection("WEB_CLASSIFICATION_INVALID", "document_classification")
        End If
        Dim number As Int32
        ' NumberStyles.None rejects a leading sign, so -1 fails here, and so does a value too
        ' large for Int32.
        If Not Int32.TryParse(token.ToString(), NumberStyles.None, CultureInfo.InvariantCulture, number) OrElse
           number < 0 OrElse number > 2 Then
            Throw New SilaWebRejection("WEB_CLASSIFICATION_INVALID", "document_classification")
        End If
        ' The range is checked before the label switch, so a value of 3 reports INVALID even when
        ' labels are disabled.
        If Not SilaDocumentClassification.LabelEnabled() Then
            Throw New SilaWebRejection("WEB_CLASSIFICATION_DISABLED", "document_classification")
        End If
        Dim level As SilaDocumentClassificationLevel = CType(CByte(number), SilaDocumentClassificationLevel)
        ' This compares byte values, so level 2 against a clearance of 1 is denied.
        If CByte(level) > CByte(SilaDocumentClassification.Clearance(Function(key As String) user.Can(key))) Then
            Throw New SilaWebRejection("WEB_CLASSIFICATION_DENIED", "document_classification")
        End If
        Return level
    End Function

#End Region

End Class
