''' <summary>
''' يوحد قراءة الحسابات المقابلة في وحدات الإيصالات تبعاً للمنطق المحاسبي.
''' </summary>
Public NotInheritable Class VelratoWorkspaceReceiptAnalyticsContract

    Private Sub New()
    End Sub

    ''' <summary>
    ''' An explicit requested perspective is returned unchanged, and only Automatic is resolved from
    ''' the code. Code 8 maps to credit counterparty, 9 to debit counterparty and 12 to credit
    ''' source with debit destination. Any other code, such as 19, stays Automatic.
    ''' </summary>
    Public Shared Function ResolvePerspective(
        documentType As Integer,
        requestedPerspective As VelratoWorkspaceReceiptAccountPerspective) As VelratoWorkspaceReceiptAccountPerspective

        If requestedPerspective <> VelratoWorkspaceReceiptAccountPerspective.Automatic Then
            Return requestedPerspective
        End If

        Select Case documentType
            Case 8
                Return VelratoWorkspaceReceiptAccountPerspective.CreditCounterparty

            Case 9
                Return VelratoWorkspaceReceiptAccountPerspective.DebitCounterparty

            Case 12
                Return VelratoWorkspaceReceiptAccountPerspective.CreditSourceDebitDestination

            Case Else
                Return VelratoWorkspaceReceiptAccountPerspective.Automatic
        End Select
    End Function

    ''' <summary>
    ''' Only DebitCounterparty selects "TreeID_ma". Every other perspective, Automatic included,
    ''' selects "TreeID_da".
    ''' </summary>
    Public Shared Function PrimaryAccountColumn(
        perspective As VelratoWorkspaceReceiptAccountPerspective) As String

        Return If(perspective = VelratoWorkspaceReceiptAccountPerspective.DebitCounterparty,
                  "TreeID_ma",
                  "TreeID_da")
    End Function

    ''' <summary>
    ''' Always returns the column PrimaryAccountColumn did not, so the two methods form a swapped
    ''' pair. For DebitCounterparty this gives "TreeID_da", and for any other perspective it gives
    ''' "TreeID_ma".
    ''' </summary>
    Public Shared Function SecondaryAccountColumn(
        perspective As VelratoWorkspaceReceiptAccountPerspective) As String

        Return If(String.Equals(PrimaryAccountColumn(perspective), "TreeID_da", StringComparison.OrdinalIgnoreCase),
                  "TreeID_ma",
                  "TreeID_da")
    End Function
End Class
