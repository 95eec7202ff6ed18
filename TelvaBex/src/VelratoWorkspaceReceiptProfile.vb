''' <summary>
''' يحدد مقتنيات وحدات الإيصالات ومعانيها دون توجيه السلوك عبر أسماء النصوص.
''' </summary>
Public NotInheritable Class VelratoWorkspaceReceiptProfile

    Public Property ModuleKey As String = String.Empty

    Public Property ModuleCaption As String = String.Empty

    Public Property ModuleDescription As String = String.Empty

    ''' <summary>
    ''' Can differ from ModuleKey. The combined profile uses "Receipts" here with the key
    ''' "Collections".
    ''' </summary>
    Public Property ModuleType As String = String.Empty

    Public Property ReportCaption As String = String.Empty

    Public Property ReportPageCaption As String = String.Empty

    ''' <summary>
    ''' The first entry becomes PrimaryDocumentType, so the order of this list matters.
    ''' </summary>
    Public Property DocumentTypes As Integer() = Array.Empty(Of Integer)()

    ''' <summary>
    ''' Kept apart from DocumentTypes, and PrimaryDocumentType ignores it. Only the settlements
    ''' profile fills it, with code 25.
    ''' </summary>
    Public Property VoucherDocumentTypes As Integer() = Array.Empty(Of Integer)()

    ''' <summary>
    ''' Defaults to StandardReceipt. Only the foreign currency factory changes it.
    ''' </summary>
    Public Property FormKind As VelratoWorkspaceReceiptFormKind =
        VelratoWorkspaceReceiptFormKind.StandardReceipt

    ''' <summary>
    ''' Defaults to SingleSurface, unlike the invoice profile's DocumentTypePages. No factory here
    ''' changes it.
    ''' </summary>
    Public Property RibbonPresentationMode As VelratoWorkspaceRibbonPresentationMode =
        VelratoWorkspaceRibbonPresentationMode.SingleSurface

    ''' <summary>
    ''' The settlements and combined factories set both settlement flags to True. Those two
    ''' factories also map fallback names for codes 11 and 1011.
    ''' </summary>
    Public Property IncludeCashSettlement As Boolean

    Public Property IncludeCardSettlement As Boolean

    ''' <summary>
    ''' May hold codes that are not in DocumentTypes. Settlements maps 11, 1011 and 25 alongside 12.
    ''' </summary>
    Public Property FallbackDocumentNames As Dictionary(Of Integer, String) =
        New Dictionary(Of Integer, String)()

    ''' <summary>
    ''' Per-code overrides that GetAccountPerspective checks before the analytics contract's
    ''' defaults.
    ''' </summary>
    Public Property AccountPerspectives As Dictionary(Of Integer, VelratoWorkspaceReceiptAccountPerspective) =
        New Dictionary(Of Integer, VelratoWorkspaceReceiptAccountPerspective)()

    Public ReadOnly Property PrimaryDocumentType As Integer
        Get
            ' Gives 0 when the list is Nothing or empty. For example, the combined profile's {8,
            ' 9, 12} gives 8, and foreign currency gives 19.
            Return If(DocumentTypes Is Nothing OrElse DocumentTypes.Length = 0,
                      0,
                      DocumentTypes(0))
        End Get
    End Property

    ''' <summary>
    ''' Uses the same rule as the invoice profile. A mapped code gives its name, or an empty string
    ''' if that name is Nothing, and anything else gives ModuleCaption.
    ''' </summary>
    Public Function GetFallbackDocumentName(documentType As Integer) As String
        Dim name As String = Nothing
        Return If(FallbackDocumentNames IsNot Nothing _
                  AndAlso FallbackDocumentNames.TryGetValue(documentType, name),
                  If(name, String.Empty),
                  ModuleCaption)
    End Function

    ''' <summary>
    ''' A dictionary entry wins. Otherwise the contract resolves the code from Automatic. Foreign
    ''' currency code 19 has no entry and no contract case, so it stays Automatic.
    ''' </summary>
    Public Function GetAccountPerspective(documentType As Integer) As VelratoWorkspaceReceiptAccountPerspective
        Dim perspective As VelratoWorkspaceReceiptAccountPerspective
        Return If(AccountPerspectives IsNot Nothing _
                  AndAlso AccountPerspectives.TryGetValue(documentType, perspective),
                  perspective,
                  VelratoWorkspaceReceiptAnalyticsContract.ResolvePerspective(
                      documentType,
                      VelratoWorkspaceReceiptAccountPerspective.Automatic))
    End Function

    ''' <summary>
    ''' The perspective entry for code 8 matches what the contract would resolve, so removing it
    ''' would not change the result for 8.
    ''' </summary>
    Public Shared Function CreateCollections() As VelratoWorkspaceReceiptProfile
        Return New VelratoWorkspaceReceiptProfile With {
            .ModuleKey = "Collections",
            .ModuleCaption = "المقبوضات",
            .ModuleDescription = "ملخص وتحليل وسجل حركة جميع دفاتر القبض المسموحة",
            .ModuleType = "Collections",
            .ReportCaption = "تقرير المقبوضات",
            .ReportPageCaption = "تقارير المقبوضات",
            .DocumentTypes = New Integer() {8},
            .AccountPerspectives = New Dictionary(Of Integer, VelratoWorkspaceReceiptAccountPerspective) From {
                {8, VelratoWorkspaceReceiptAccountPerspective.CreditCounterparty}
            },
            .FallbackDocumentNames = New Dictionary(Of Integer, String) From {
                {8, "إيصالات القبض"}
            }
        }
    End Function

    ''' <summary>
    ''' Its single code 9 resolves to debit counterparty, so PrimaryAccountColumn gives "TreeID_ma"
    ''' for this module.
    ''' </summary>
    Public Shared Function CreatePayments() As VelratoWorkspaceReceiptProfile
        Return New VelratoWorkspaceReceiptProfile With {
            .ModuleKey = "Payments",
            .ModuleCaption = "المدفوعات",
            .ModuleDescription = "ملخص وتحليل وسجل حركة جميع دفاتر الصرف المسموحة",
            .ModuleType = "Payments",
            .ReportCaption = "تقرير المدفوعات",
            .ReportPageCaption = "تقارير المدفوعات",
            .DocumentTypes = New Integer() {9},
            .AccountPerspectives = New Dictionary(Of Integer, VelratoWorkspaceReceiptAccountPerspective) From {
                {9, VelratoWorkspaceReceiptAccountPerspective.DebitCounterparty}
            },
            .FallbackDocumentNames = New Dictionary(Of Integer, String) From {
                {9, "إيصالات الصرف"}
            }
        }
    End Function

    ''' <summary>
    ''' Settlement code 12 is the primary type, and voucher code 25 is held separately. Both
    ''' settlement flags are on.
    ''' </summary>
    Public Shared Function CreateSettlements() As VelratoWorkspaceReceiptProfile
        Return New VelratoWorkspaceReceiptProfile With {
            .ModuleKey = "Settlements",
            .ModuleCaption = "التسويات",
            .ModuleDescription = "إيصالات التسوية وتسوية الخزينة وتسوية البضاعة",
            .ModuleType = "Settlements",
            .ReportCaption = "تقرير إيصالات التسوية",
            .ReportPageCaption = "تقارير إيصالات التسوية",
            .DocumentTypes = New Integer() {12},
            .VoucherDocumentTypes = New Integer() {25},
            .AccountPerspectives = New Dictionary(Of Integer, VelratoWorkspaceReceiptAccountPerspective) From {
                {12, VelratoWorkspaceReceiptAccountPerspective.CreditSourceDebitDestination}
            },
            .IncludeCashSettlement = True,
            .IncludeCardSettlement = True,
            .FallbackDocumentNames = New Dictionary(Of Integer, String) From {
                {12, "إيصالات التسوية"},
                {11, "تسوية خزينة"},
                {1011, "تسوية بطاقة"},
                {25, "سند مالي"}
            }
        }
    End Function

    ''' <summary>
    ''' Sets no AccountPerspectives, so codes 19 and 20 both resolve to Automatic. The settlement
    ''' flags stay False.
    ''' </summary>
    Public Shared Function CreateForeignCurrency() As VelratoWorkspaceReceiptProfile
        Return New VelratoWorkspaceReceiptProfile With {
            .ModuleKey = "ForeignCurrency",
            .ModuleCaption = "إدارة العملات الأجنبية",
            .ModuleDescription = "شراء وبيع العملات ومتابعة حركة جميع الدفاتر المسموحة",
            .ModuleType = "ForeignCurrency",
            .ReportCaption = "تقرير حركة العملات الأجنبية",
            .ReportPageCaption = "تقارير العملات الأجنبية",
            .DocumentTypes = New Integer() {19, 20},
            .FormKind = VelratoWorkspaceReceiptFormKind.ForeignCurrencyReceipt,
            .FallbackDocumentNames = New Dictionary(Of Integer, String) From {
                {19, "إذن شراء عملة"},
                {20, "إذن بيع عملة"}
            }
        }
    End Function

    ''' <summary>
    ''' Reuses ModuleKey "Collections", so only fields such as ModuleType ("Receipts") tell it apart
    ''' from CreateCollections. It has no voucher codes and no name for 25.
    ''' </summary>
    Public Shared Function CreateCombined() As VelratoWorkspaceReceiptProfile
        Return New VelratoWorkspaceReceiptProfile With {
            .ModuleKey = "Collections",
            .ModuleCaption = "المقبوضات والمدفوعات",
            .ModuleDescription = "ملخص وتحليل وسجل حركة الإيصالات",
            .ModuleType = "Receipts",
            .ReportCaption = "تقرير حركة الإيصالات",
            .ReportPageCaption = "تقارير الإيصالات",
            .DocumentTypes = New Integer() {8, 9, 12},
            .AccountPerspectives = New Dictionary(Of Integer, VelratoWorkspaceReceiptAccountPerspective) From {
                {8, VelratoWorkspaceReceiptAccountPerspective.CreditCounterparty},
                {9, VelratoWorkspaceReceiptAccountPerspective.DebitCounterparty},
                {12, VelratoWorkspaceReceiptAccountPerspective.CreditSourceDebitDestination}
            },
            .IncludeCashSettlement = True,
            .IncludeCardSettlement = True,
            .FallbackDocumentNames = New Dictionary(Of Integer, String) From {
                {8, "إيصالات القبض"},
                {9, "إيصالات الصرف"},
                {12, "إيصالات التسوية"},
                {11, "تسوية خزينة"},
                {1011, "تسوية بطاقة"}
            }
        }
    End Function
End Class
