' Saves a booking receipt through a fast path. It validates the form, resolves the accounts and
' computed amounts, and writes the header into DrM1. It then builds a request whose detail
' callback produces the journal lines. The commit runs on a background thread, and the completion
' callback handles printing. Most values the callback uses are locals captured by the lambda, so
' they must be resolved before the request is built.
Imports Bunifu.Framework.Lib
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model
Imports iTextSharp.text
Imports Newtonsoft.Json

Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Fast Save"
    ''' <summary>
    ''' The steps run in a fixed order: validation, account resolution, amount calculation, header
    ''' save, request build, then handoff. esalNo and docNo only feed the progress message and the
    ''' completion step. ConsumeID defaults to 0 and is passed through unchanged.
    ''' </summary>
    Private Sub FastSaveEsal(ByVal esalNo As String, ByVal docNo As Object, Optional ByVal ConsumeID As Integer = 0)

        ' ===== Shared validation =====
        If ValidateOBJHajez() = False Then Exit Sub

        ' Read before any other work so the request carries the program row's key.
        Dim groupAKeyDr As String = ProgDr.Item("KeyDr").ToString()

        ' If the cash-box or credit account check fails, the user sees the message and nothing is
        ' saved or queued.
        If CheckCashReceiptAccounts(PosDr, DrM1) = False Then
            OBJ.Msg("يجب إدخال صندوج و حساب دائن في إعدادات نقظة البيع", "Error")
            Exit Sub
        End If

        ' GatherAccount runs only when this program flag equals 1 and the CosetElBahz setting is
        ' non-zero.
        Dim GAID As Integer = Val(TelvaBexModule.ProgDr("ElkhsmMenHesabarhanBahz"))
        If GAID = 1 AndAlso Val(SysSetting.Dr("CosetElBahz")) <> 0 Then
            GatherAccount(GAID, 0, "")
        End If

        ' ===== Resolve tree accounts =====
        Dim treeID As Integer
        Dim treeIDBaldai As Integer
        Dim treeIDEgraat As Integer
        ' The three accounts come back through ByRef arguments. treeIDEgraat becomes the prefix of
        ' every line's TreeCostID, with d.TreeCostText appended.
        ResolveTreeAccounts(treeID, treeIDBaldai, treeIDEgraat)

        ' ===== Resolve driver account =====
        Dim treeIDdriver As Integer
        Dim treeNamedriver As String
        ' The driver account is used only when d.UseDriverAccount is true; otherwise the driver
        ' line posts to d.DriverDefaultTreeID.
        ResolveDriverAccount(treeIDdriver, treeNamedriver)

        ' ===== Compute esal data =====
        Dim d As EsalFastSaveData = ComputeEsalFastSaveData()

        ' ===== POZ safety deposit =====
        Dim krsPOZ As KrsJudicalCustody = BuildPOZKrsCustody()

        ' ===== Save header (DrM1) =====
        ' Populate all DrM1 columns before closing data entry
        SaveHeaderDataMem()

        ' Assigned only inside the callback, so it holds request.CreditTreeText as it is when the
        ' callback runs, not when the request is created.
        Dim creditTree As String

        ' ===== Build fast save request =====
        ' AutoNumSanad=Leave so the worker fetches the real number directly
        Dim request As New VelratoReceiptFastSaveRequest With {
            .TargetForm = Me,
            .OriginalHeaderRow = DrM1,
            .WarningControl = WarningSanadMa,
            .AutoNumOption = AutoNumOptions.Leave.GetHashCode(),
            .GroupAKeyDr = groupAKeyDr,
            .DocumentIDProgDrKey = "SandueqEsalID",
            .AfterSaveCallback = AddressOf OnEsalCaptured,
            .ConsumeID = ConsumeID,
            .ConsumeScope = "SandueqEsal_",
            .BuildAllDetails = Function(esalText As String, documentNo As String)

                                   ' The lambda refers to request itself, which works because the
                                   ' callback runs only after the object has been built and
                                   ' assigned.
                                   creditTree = request.CreditTreeText

                                   ' ===== Sanad details =====
                                   Dim details As New List(Of String)
                                   ' Every line starts with this prefix, so all lines of one
                                   ' receipt share the document type and the number passed in as
                                   ' esalText.
                                   Dim linePrefix As String = "QaidID=0, DocumentType=" & ESalDocumentType & ", DocumentID=" & esalText

                                   ' Main debit
                                   details.Add(linePrefix & ", TreeID=" & treeID & ", TreeCostID=" & treeIDEgraat & d.TreeCostText & ",  Currma=" & d.KsrsASIL & ", Currda=0, ma=" & d.KsrsASIL & ", da=0, DocumentWait=0, Note=" & d.KsrsASILYText & ", CurrID=" & PosDr.Item("CurrID") & ", CurrSarf=" & OBJ.ToDec(1) & ", Del=" & PosDr.Item("Del") & " ")

                                   ' Deduction debit
                                   If d.DiscountAmount <> 0 Then
                                       ' The discount is posted twice under the same condition: a
                                       ' debit here on the discount account and a matching credit
                                       ' near the end on creditTree. For example, a discount of 10
                                       ' adds ma=10 on one account and da=10 on the other.
                                       details.Add(linePrefix & ", TreeID=" & d.DiscountTreeID & ", TreeCostID=" & treeIDEgraat & d.TreeCostText & ",  Currma=" & d.DiscountAmount & ", Currda=0, ma=" & d.DiscountAmount & ", da=0, DocumentWait=0, Note=خصم من [ " & d.DiscountName & " ] رقم: " & esalText & ", CurrID=" & PosDr.Item("CurrID") & ", CurrSarf=" & OBJ.ToDec(1) & ", Del=" & PosDr.Item("Del") & " ")
                                   End If

                                   ' Union revenue
                                   details.Add(linePrefix & ", TreeID=" & d.NiqabaTreeID & ", TreeCostID=" & treeIDEgraat & d.TreeCostText & ",  Currma=0, Currda=" & d.TaxNiqaba & ", ma=0, da=" & d.TaxNiqaba & ", DocumentWait=0, Note=عوائد النقابة في إيصال حجز رقم: " & documentNo.Trim() & ", CurrID=" & PosDr.Item("CurrID") & ", CurrSarf=" & OBJ.ToDec(1) & ", Del=" & PosDr.Item("Del") & " ")

                                   ' Municipal revenue
                                   details.Add(linePrefix & ", TreeID=" & treeIDBaldai & ", TreeCostID=" & treeIDEgraat & d.TreeCostText & ",  Currma=0, Currda=" & d.TaxBaldai & ", ma=0, da=" & d.TaxBaldai & ", DocumentWait=0, Note=عوائد البلدي في إيصال حجز رقم: " & documentNo.Trim() & ", CurrID=" & PosDr.Item("CurrID") & ", CurrSarf=" & OBJ.ToDec(1) & ", Del=" & PosDr.Item("Del") & " ")

                                   ' Driver dues
                                   If d.HasDriverEntry Then
                                       ' Boxed as Object because the two branches give the tree ID
                                       ' from different sources.
                                       Dim driverTree As Object = If(CBool(d.UseDriverAccount), treeIDdriver, d.DriverDefaultTreeID)
                                       details.Add(linePrefix & ", TreeID=" & driverTree & ", TreeCostID=" & treeIDEgraat & d.TreeCostText & ",  Currma=0, Currda=" & d.TaxDriver & ", ma=0, da=" & d.TaxDriver & ", DocumentWait=0, Note=مستحقات السائق في إيصال حجز رقم: " & documentNo.Trim() & ", CurrID=" & PosDr.Item("CurrID") & ", CurrSarf=" & OBJ.ToDec(1) & ", Del=" & PosDr.Item("Del") & " ")
                                   End If

                                   ' Deduction credit
                                   If d.DiscountAmount <> 0 Then
                                       details.Add(linePrefix & ", TreeID=" & creditTree & ", TreeCostID=" & treeIDEgraat & d.TreeCostText & ",  Currma=0, Currda=" & d.DiscountAmount & ", ma=0, da=" & d.DiscountAmount & ", DocumentWait=0, Note=خصم من [ " & d.DiscountName & " ] رقم: " & esalText & ", CurrID=" & PosDr.Item("CurrID") & ", CurrSarf=" & OBJ.ToDec(1) & ", Del=" & PosDr.Item("Del") & " ")
                                   End If

                                   ' The list holds 3 to 6 lines: the main debit, union and
                                   ' municipal lines always, plus two discount lines and one
                                   ' driver line when they apply.
                                   Return details
                               End Function
        }

        ' ===== POZ extras =====
        BuildPOZExtras(request, krsPOZ)

        ' Coerce receipt fields first
        NormalizeReceiptFields(request)

        ' Keep restore payload aligned with request values
        request.ConsumeTotal = request.TotalEsal

        ' ===== Print & New intents =====
        Dim printAfter As Boolean = (LockSaveTmp = True)
        ' Both intents are captured before the handoff. Printing needs only LockSaveTmp, while
        ' opening a new form also needs NewAfterSave = 1.
        Dim newAfter As Boolean = (LockSaveTmp = True AndAlso Val(PosDr.Item("NewAfterSave")) = 1)

        ' ===== Handoff to background commit thread =====
        FastSaveThread(request,
                       "جاري حفظ الإيصال ورقمه " & OneOfESalNo(esalNo, docNo) & " ونقله الى الشاشة الرئيسية",
                       Function()
                           ' This function is what FastSaveThread runs to commit the request.
                           Return VelratoReceiptFastSave.Commit(request)
                       End Function,
                       Sub(result As VelratoReceiptFastSaveResult)
                           ' The completion step receives the commit result together with docNo
                           ' and the print intent captured earlier.
                           CompleteFastSave(result, docNo, printAfter)
                       End Sub)

        ' Called as soon as FastSaveThread returns; it receives the newAfter intent computed
        ' above.
        OpenNewFormAfterFastSave(newAfter)
    End Sub

#End Region

End Class
