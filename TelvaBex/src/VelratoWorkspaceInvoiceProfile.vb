''' <summary>
''' ملف إعدادات المستندات الفاتورية الذي يربط الوحدة بأنواع المستندات ويصف
''' سلوك لوحة التحكم، الواجهة الشريطية، والتقارير الخاصة بالوحدة.
''' </summary>
Public NotInheritable Class VelratoWorkspaceInvoiceProfile

    ''' <summary>
    ''' The ownership policy matches this key, ignoring case, against "Sales", "Purchases" and
    ''' "StockDocuments". For those three keys its fixed code lists take precedence over
    ''' DocumentTypes.
    ''' </summary>
    Public Property ModuleKey As String = String.Empty

    Public Property ModuleCaption As String = String.Empty

    Public Property ModuleDescription As String = String.Empty

    ''' <summary>
    ''' Need not equal ModuleKey: the stock documents profile sets "Inventory" here while its key is
    ''' "StockDocuments".
    ''' </summary>
    Public Property ReportModuleType As String = String.Empty

    ''' <summary>
    ''' Defaults to Sales. Each factory below sets its own mode.
    ''' </summary>
    Public Property DashboardMode As VelratoWorkspaceDashboardMode = VelratoWorkspaceDashboardMode.Sales

    ''' <summary>
    ''' Defaults to DocumentTypePages, and no factory in this class changes it.
    ''' </summary>
    Public Property RibbonPresentationMode As VelratoWorkspaceRibbonPresentationMode =
        VelratoWorkspaceRibbonPresentationMode.DocumentTypePages

    ''' <summary>
    ''' Numeric document type codes the profile covers. The ownership policy reads this list only
    ''' when ModuleKey has no fixed entry, and then keeps just the positive, distinct codes.
    ''' </summary>
    Public Property DocumentTypes As Integer() = Array.Empty(Of Integer)()

    ''' <summary>
    ''' Keyed by the same codes as DocumentTypes and read by GetFallbackDocumentName.
    ''' </summary>
    Public Property FallbackDocumentNames As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)()

    ''' <summary>
    ''' Looks up the code in FallbackDocumentNames. A mapped Nothing value gives an empty string,
    ''' and a missing code or a Nothing dictionary gives ModuleCaption. For example, the sales
    ''' profile maps 3 to its returns name but returns the module caption for 2.
    ''' </summary>
    Public Function GetFallbackDocumentName(documentType As Integer) As String
        Dim name As String = Nothing
        Return If(FallbackDocumentNames IsNot Nothing _
                  AndAlso FallbackDocumentNames.TryGetValue(documentType, name),
                  If(name, String.Empty),
                  ModuleCaption)
    End Function

    ''' <summary>
    ''' Covers codes 1, 3, 5 and 17, the same set the ownership policy fixes for "Sales".
    ''' </summary>
    Public Shared Function CreateSales() As VelratoWorkspaceInvoiceProfile
        Return New VelratoWorkspaceInvoiceProfile With {
            .ModuleKey = "Sales",
            .ModuleCaption = "المبيعات",
            .ModuleDescription = "ملخص وتحليل وسجل حركة نوع مستند المبيعات المختار",
            .ReportModuleType = "Sales",
            .DashboardMode = VelratoWorkspaceDashboardMode.Sales,
            .DocumentTypes = New Integer() {1, 3, 5, 17},
            .FallbackDocumentNames = New Dictionary(Of Integer, String) From {
                {1, "فواتير المبيعات"},
                {3, "مردودات المبيعات"},
                {5, "عروض الأسعار"},
                {17, "أوامر البيع"}
            }
        }
    End Function

    ''' <summary>
    ''' Covers codes 2, 4, 13 and 18, the same set the ownership policy fixes for "Purchases".
    ''' </summary>
    Public Shared Function CreatePurchases() As VelratoWorkspaceInvoiceProfile
        Return New VelratoWorkspaceInvoiceProfile With {
            .ModuleKey = "Purchases",
            .ModuleCaption = "المشتريات",
            .ModuleDescription = "ملخص وتحليل وسجل حركة نوع مستند المشتريات المختار",
            .ReportModuleType = "Purchases",
            .DashboardMode = VelratoWorkspaceDashboardMode.Purchases,
            .DocumentTypes = New Integer() {2, 4, 13, 18},
            .FallbackDocumentNames = New Dictionary(Of Integer, String) From {
                {2, "فواتير المشتريات"},
                {4, "مردودات المشتريات"},
                {13, "طلبات الشراء"},
                {18, "أوامر الشراء"}
            }
        }
    End Function

    ''' <summary>
    ''' Lists code 10 before 6, the same order the ownership policy returns for "StockDocuments".
    ''' </summary>
    Public Shared Function CreateStockDocuments() As VelratoWorkspaceInvoiceProfile
        Return New VelratoWorkspaceInvoiceProfile With {
            .ModuleKey = "StockDocuments",
            .ModuleCaption = "المستندات المخزنية",
            .ModuleDescription = "مذكرات المخزون ومستندات مخزون أول المدة",
            .ReportModuleType = "Inventory",
            .DashboardMode = VelratoWorkspaceDashboardMode.StockDocuments,
            .DocumentTypes = New Integer() {10, 6},
            .FallbackDocumentNames = New Dictionary(Of Integer, String) From {
                {10, "مذكرات المخزون"},
                {6, "مخزون أول المدة"}
            }
        }
    End Function

    ''' <summary>
    ''' Builds a new stock documents profile on each call, so both factory names give the same key,
    ''' codes and dashboard mode.
    ''' </summary>
    Public Shared Function CreateInventory() As VelratoWorkspaceInvoiceProfile
        Return CreateStockDocuments()
    End Function

    ''' <summary>
    ''' "Manufacturing" has no fixed entry in the ownership policy, so ownership for this profile
    ''' comes from its DocumentTypes 14, 15 and 16.
    ''' </summary>
    Public Shared Function CreateManufacturing() As VelratoWorkspaceInvoiceProfile
        Return New VelratoWorkspaceInvoiceProfile With {
            .ModuleKey = "Manufacturing",
            .ModuleCaption = "أوامر العمل والتصنيع",
            .ModuleDescription = "ملخص مستندات التصنيع وحركة المواد وأوامر العمل",
            .ReportModuleType = "Manufacturing",
            .DashboardMode = VelratoWorkspaceDashboardMode.Manufacturing,
            .DocumentTypes = New Integer() {14, 15, 16},
            .FallbackDocumentNames = New Dictionary(Of Integer, String) From {
                {14, "مستندات التصنيع"},
                {15, "أذونات الصرف"},
                {16, "أذونات الاستلام"}
            }
        }
    End Function
End Class

''' <summary>
''' Decides which document type codes a module owns. A fixed table for three module keys overrides
''' the profile's own list.
''' </summary>
Public NotInheritable Class VelratoWorkspaceDocumentModuleOwnershipPolicy

    ''' <summary>
    ''' Only shared members exist, so the constructor is private.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a new array on each call, so a caller that changes the result does not affect later
    ''' calls.
    ''' </summary>
    Public Shared Function GetOwnedDocumentTypes(moduleKey As String) As Integer()
        If String.Equals(moduleKey, "Sales", StringComparison.OrdinalIgnoreCase) Then
            Return New Integer() {1, 3, 5, 17}
        End If

        If String.Equals(moduleKey, "Purchases", StringComparison.OrdinalIgnoreCase) Then
            Return New Integer() {2, 4, 13, 18}
        End If

        If String.Equals(moduleKey, "StockDocuments", StringComparison.OrdinalIgnoreCase) Then
            Return New Integer() {10, 6}
        End If

        ' A Nothing or unrecognised key gives an empty array. NormalizeOwnedDocumentTypes treats
        ' that as "no fixed list".
        Return Array.Empty(Of Integer)()
    End Function

    ''' <summary>
    ''' A Nothing profile owns no codes.
    ''' </summary>
    Public Shared Function NormalizeOwnedDocumentTypes(profile As VelratoWorkspaceInvoiceProfile) As Integer()
        If profile Is Nothing Then
            Return Array.Empty(Of Integer)()
        End If

        Dim ownedDocumentTypes = GetOwnedDocumentTypes(profile.ModuleKey)

        If ownedDocumentTypes.Length > 0 Then
            Return ownedDocumentTypes
        End If

        ' A Nothing list counts as empty. Codes of zero or below are dropped and duplicates
        ' removed, keeping first-seen order, so {14, 0, 15, 14} becomes {14, 15}.
        Return If(profile.DocumentTypes, Array.Empty(Of Integer)()) _
            .Where(Function(documentType) documentType > 0) _
            .Distinct() _
            .ToArray()
    End Function

    ''' <summary>
    ''' Rejects codes of zero or below before building the normalized list, which is rebuilt on
    ''' every call. A sales profile owns code 1 even if its DocumentTypes no longer list it, because
    ''' the key's fixed table wins.
    ''' </summary>
    Public Shared Function OwnsDocumentType(profile As VelratoWorkspaceInvoiceProfile, documentType As Integer) As Boolean
        Return documentType > 0 _
               AndAlso NormalizeOwnedDocumentTypes(profile).Contains(documentType)
    End Function
End Class
