' Upgrades the login database once and then tunes it on every call. While a seed check reports no
' stored results, it seeds company data, back-fills base amounts from foreign-currency amounts
' times the exchange rate, and fills empty document numbers from row IDs. In the same case it
' folds three receipt tables into TblEsal. It then always ensures a set of indexes exists and
' clears a session cache. Each SqlCommand result text is gathered in the shared ERR string, and
' non-blank text is treated as a failure shown through FrmVelratoErrorDetails. The order matters:
' seeding comes before the back-fills, and the row moves come before TblSheet is repointed and the
' source tables are dropped.
Partial Public Class FrmLogin
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs its work in two stages. The first stage, from the seed check down to its End If,
    ''' changes data only when SeedResultsPresent returns False. The second stage is the index batch
    ''' at the end, which runs on every call. ERR is not declared here, so it is shared state: each
    ''' report block reads only what was gathered since ERR was last reset or overwritten.
    ''' </summary>
    Public Sub DocumentType_Currency_Insert()
        ' The connection string and IsUpdated are handed to the gate, and only a False result
        ' enters the upgrade block. Note the indentation: the If on this line is closed by the
        ' second-to-last End If, not by the one after the _ChechTable block. Every statement down
        ' to that End If is therefore inside this check.
        If Not SilaLoginSeedGate.SeedResultsPresent(OBJ.SQLconn.ConnectionString, IsUpdated) Then
        ' Seeding runs before any back-fill, so rows it inserts are also covered by the currency
        ' and document-number passes that follow.
        SilaCompanySeedService.SeedAtFirstLogin(OBJ.SQLconn.ConnectionString)

        ' Starts an empty accumulator. Each later statement appends vbCrLf plus whatever
        ' SqlCommand returns, so ERR.Trim is blank only when every call returned blank or
        ' whitespace-only text.
        ERR = ""
        ' Copies the foreign amount times the rate into FatoraTotal, but only where FatoraTotal is
        ' 0 or NULL, so existing base values are never overwritten. Example: CurrFatoraTotal 200
        ' and CurrSarf 1.5 write 300. A product above 99999999.99, such as 120000000, is skipped
        ' and the row stays 0 or NULL. The OR branch turns a NULL FatoraTotal with a product of 0
        ' into 0, while a 0 with a 0 or NULL product is left untouched.
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblFatora SET FatoraTotal = CurrFatoraTotal * CurrSarf WHERE (FatoraTotal = 0 OR FatoraTotal IS NULL)  AND ISNULL(CurrFatoraTotal * CurrSarf, 0) <= CAST(99999999.99 AS NUMERIC(18, 2)) AND (ISNULL(CurrFatoraTotal * CurrSarf, 0) <> 0 OR (FatoraTotal IS NULL AND CurrFatoraTotal * CurrSarf IS NOT NULL));", True)
        ' Follows the same fill rule as FatoraTotal but has no upper bound on the product. Any
        ' nonzero product is written, however large.
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblFatora SET FatoraAlkhasm=CurrFatoraAlkhasm*CurrSarf WHERE (FatoraAlkhasm=0 OR FatoraAlkhasm IS NULL) AND (ISNULL(CurrFatoraAlkhasm*CurrSarf,0)<>0 OR (FatoraAlkhasm IS NULL AND CurrFatoraAlkhasm*CurrSarf IS NOT NULL))", True)
        ' Carries the same 99999999.99 ceiling as FatoraTotal. It is an upper bound only, so a
        ' negative product still passes.
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblFatora SET FatoraAlsafy = CurrFatoraAlsafy * CurrSarf WHERE (FatoraAlsafy = 0 OR FatoraAlsafy IS NULL)  AND ISNULL(CurrFatoraAlsafy * CurrSarf, 0) <= CAST(99999999.99 AS NUMERIC(18, 2)) AND (ISNULL(CurrFatoraAlsafy * CurrSarf, 0) <> 0 OR (FatoraAlsafy IS NULL AND CurrFatoraAlsafy * CurrSarf IS NOT NULL));", True)
        ' Has no ceiling, like FatoraAlkhasm. A NULL CurrSarf makes the product NULL, and with a 0
        ' base the ISNULL check turns that into 0, so the row is skipped.
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblFatora SET FatoraAlmadfo=CurrFatoraAlmadfo*CurrSarf WHERE (FatoraAlmadfo=0 OR FatoraAlmadfo IS NULL) AND (ISNULL(CurrFatoraAlmadfo*CurrSarf,0)<>0 OR (FatoraAlmadfo IS NULL AND CurrFatoraAlmadfo*CurrSarf IS NOT NULL))", True)
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblFatora SET FatoraAlbaqy=CurrFatoraAlbaqy*CurrSarf WHERE (FatoraAlbaqy=0 OR FatoraAlbaqy IS NULL) AND (ISNULL(CurrFatoraAlbaqy*CurrSarf,0)<>0 OR (FatoraAlbaqy IS NULL AND CurrFatoraAlbaqy*CurrSarf IS NOT NULL))", True)

        ' Applies the same 0-or-NULL fill to receipt values in TblEsal, with no ceiling.
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblEsal SET EsalAlQema=CurrEsalAlQema*CurrSarf WHERE (EsalAlQema=0 OR EsalAlQema IS NULL) AND (ISNULL(CurrEsalAlQema*CurrSarf,0)<>0 OR (EsalAlQema IS NULL AND CurrEsalAlQema*CurrSarf IS NOT NULL))", True)
        ' Fills line prices in TblFatoraHaraka under the same 99999999.99 ceiling as the invoice
        ' totals. Rows whose CurrSar or CurrSarf is NULL are left alone unless Sar itself is NULL.
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblFatoraHaraka SET Sar = CurrSar * CurrSarf WHERE (Sar = 0 OR Sar IS NULL)  AND ISNULL(CurrSar * CurrSarf, 0) <= CAST(99999999.99 AS NUMERIC(18, 2)) AND (ISNULL(CurrSar * CurrSarf, 0) <> 0 OR (Sar IS NULL AND CurrSar * CurrSarf IS NOT NULL));", True)

        ' Fills both sides of TblQaid, ma here and da on the next statement, independently. A row
        ' with only one side empty gets only that side filled.
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblQaid SET ma=Currma*CurrSarf WHERE (ma=0 OR ma IS NULL) AND (ISNULL(Currma*CurrSarf,0)<>0 OR (ma IS NULL AND Currma*CurrSarf IS NOT NULL))", True)
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblQaid SET da=Currda*CurrSarf WHERE (da=0 OR da IS NULL) AND (ISNULL(Currda*CurrSarf,0)<>0 OR (da IS NULL AND Currda*CurrSarf IS NOT NULL))", True)
        ' Shows the currency report only when ToDec(User, Nothing) is 0 and ERR holds text beyond
        ' the vbCrLf separators. VB's And evaluates both operands, so ToDec runs even when ERR is
        ' blank.
        If OBJ.ToDec(User, Nothing) = 0 And ERR.Trim <> "" Then
            ' Passes a fixed message together with the gathered ERR text and this method's
            ' qualified name, so the detail text reaches the dialog separately from the message.
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmLogin.DocumentType_Currency_Insert", Me, MessageBoxIcon.Exclamation)
        End If
        ' Assigns instead of appending, which drops the currency-pass text. The second report
        ' therefore shows only document-number results. Each statement below sets DocumentNo to
        ' the row's own ID only where it is empty or NULL, so numbers already present are kept.
        ERR = vbCrLf & OBJ.SqlCommand("UPDATE TblQaidNo SET DocumentNo=DocumentID WHERE DocumentNo='' OR DocumentNo IS NULL", True)
        ' Checks whether the ManufacturingBatchVersion column exists before anything refers to it.
        ' When it is absent, the plain UPDATE runs. When it exists, the filtered UPDATE runs
        ' through EXEC, so the batch never has to compile a reference to that column on a database
        ' without it. The doubled quotes inside N'...' become an empty-string literal in the
        ' dynamic SQL. Rows with a ManufacturingBatchVersion above 0 keep an empty DocumentNo.
        ERR = ERR & vbCrLf & OBJ.SqlCommand("IF COL_LENGTH(N'dbo.TblFatora',N'ManufacturingBatchVersion') IS NULL UPDATE TblFatora SET DocumentNo=FatoraID WHERE DocumentNo='' OR DocumentNo IS NULL ELSE EXEC(N'UPDATE TblFatora SET DocumentNo=FatoraID WHERE (DocumentNo='''' OR DocumentNo IS NULL) AND ISNULL(ManufacturingBatchVersion,0)<=0')", True)
        ' Uses EsalID as the receipt's document number. After the later move into TblEsal, those
        ' IDs come from the three source tables.
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblEsal SET DocumentNo=EsalID WHERE DocumentNo='' OR DocumentNo IS NULL", True)
        ' Uses the same fill for TblGarmetraAmal, keyed on its own ID column.
        ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblGarmetraAmal SET DocumentNo=GarmetraAmalID WHERE DocumentNo='' OR DocumentNo IS NULL", True)
        ' This reports the document-number pass separately. Its condition on ToDec(User, Nothing)
        ' matches the one on the currency report above.
        If OBJ.ToDec(User, Nothing) = 0 And ERR.Trim <> "" Then
            ' Shows the second report under the same condition and message as the first, with the
            ' same method name.
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmLogin.DocumentType_Currency_Insert", Me, MessageBoxIcon.Exclamation)
        End If

        ' Decides whether the receipt-table move runs. TblEsalTahweel is not probed, so its rows
        ' move only when TblEsalQabd or TblEsalSarf still has a row.
        Dim _ChechTable As Boolean = False
        Try
            ' TOP(1) makes each probe read at most one row. Or evaluates both probes, so both
            ' queries run even when the first finds a row.
            If OBJ.CheckRecordExsist("SELECT TOP(1) * FROM TblEsalQabd") Or OBJ.CheckRecordExsist("SELECT TOP(1) * FROM TblEsalSarf") Then
                _ChechTable = True
            Else
                _ChechTable = False
            End If
        Catch ex As Exception
            ' Any exception from either probe leaves the flag False and skips the whole move,
            ' including the TblSheet updates and the drops.
            _ChechTable = False
        End Try

        ' Everything down to the matching End If runs only when a probe found a row. The move,
        ' TblSheet repointing and drops are skipped together otherwise.
        If _ChechTable Then

            ' One batch handles three tables in turn. For each, rows of one DocumentType (8 from
            ' Qabd, 12 from Tahweel, 9 from Sarf) are copied into TblEsal with their EsalID kept.
            ' The same IDs are then written to the matching No table, and the copied rows are
            ' deleted from the source. IDENTITY_INSERT lets the explicit EsalID go into the
            ' identity column of each No table. SQL Server allows it on only one table per
            ' session, so each OFF must come before the next ON. Rows of any other DocumentType
            ' are not copied; the DROP statements below keep any table that still holds rows. Only the Sarf
            ' part carries FatoraMasrofID.
            Dim Sql As String = vbCrLf & "INSERT INTO TblEsal (EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
               "                     TreeID_ma, TreeID_da, TreeCostID, CurrEsalAlQema, CurrEsalAlkhasm," & vbCrLf &
               "                     EsalNote, SaveUser, SaveDate, SaveTime, EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf)" & vbCrLf &
               "SELECT EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
               "       TreeID_ma, TreeID_da, TreeCostID, CurrEsalAlQema, CurrEsalAlkhasm," & vbCrLf &
               "       EsalNote, SaveUser, SaveDate, SaveTime, EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf" & vbCrLf & vbCrLf &
               "FROM TblEsalQabd " & vbCrLf &
               "WHERE DocumentType=8" & vbCrLf & vbCrLf &
                    "SET IDENTITY_INSERT TblEsalQabdNo ON;" & vbCrLf & vbCrLf &
               "INSERT INTO TblEsalQabdNo (EsalID, SaveUSer)" & vbCrLf &
               "SELECT EsalID, SaveUSer" & vbCrLf &
               "FROM TblEsalQabd " & vbCrLf &
               "WHERE DocumentType=8" & vbCrLf & vbCrLf &
                "SET IDENTITY_INSERT TblEsalQabdNo OFF;" & vbCrLf & vbCrLf &
               "DELETE FROM TblEsalQabd WHERE DocumentType=8;" & vbCrLf & vbCrLf & vbCrLf &
                "---------------------------------------------------" & vbCrLf & vbCrLf &
               "INSERT INTO TblEsal (EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
               "                     TreeID_ma, TreeID_da, TreeCostID, CurrEsalAlQema, CurrEsalAlkhasm," & vbCrLf &
               "                     EsalNote, SaveUser, SaveDate, SaveTime, EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf)" & vbCrLf &
               "SELECT EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
               "       TreeID_ma, TreeID_da, TreeCostID, CurrEsalAlQema, CurrEsalAlkhasm," & vbCrLf &
               "       EsalNote, SaveUser, SaveDate, SaveTime, EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf" & vbCrLf & vbCrLf &
               "FROM TblEsalTahweel " & vbCrLf &
               "WHERE DocumentType=12" & vbCrLf & vbCrLf &
                    "SET IDENTITY_INSERT TblEsalTahweelNo ON;" & vbCrLf & vbCrLf &
                "INSERT INTO TblEsalTahweelNo (EsalID, SaveUSer)" & vbCrLf &
                "SELECT EsalID, SaveUSer" & vbCrLf &
                "FROM TblEsalTahweel " & vbCrLf &
                "WHERE DocumentType=12" & vbCrLf & vbCrLf &
                "SET IDENTITY_INSERT TblEsalTahweelNo OFF;" & vbCrLf & vbCrLf &
               "DELETE FROM TblEsalTahweel WHERE DocumentType=12;" & vbCrLf & vbCrLf & vbCrLf &
                "---------------------------------------------------" & vbCrLf & vbCrLf &
               vbCrLf & vbCrLf &
               "INSERT INTO TblEsal ( EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
               "                     TreeID_ma, TreeID_da, TreeCostID, CurrEsalAlQema, CurrEsalAlkhasm," & vbCrLf &
               "                     EsalNote, SaveUser, SaveDate, SaveTime, EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, FatoraMasrofID, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf)" & vbCrLf & vbCrLf &
               "SELECT  EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
               "        TreeID_ma, TreeID_da, TreeCostID, CurrEsalAlQema, CurrEsalAlkhasm," & vbCrLf &
               "        EsalNote, SaveUser, SaveDate, SaveTime, EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, FatoraMasrofID, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf" & vbCrLf & vbCrLf &
               "FROM TblEsalSarf " & vbCrLf &
               "WHERE DocumentType=9" & vbCrLf & vbCrLf &
                    "SET IDENTITY_INSERT TblEsalSarfNo ON;" & vbCrLf & vbCrLf &
               "INSERT INTO TblEsalSarfNo (EsalID, SaveUSer)" & vbCrLf &
               "SELECT EsalID, SaveUSer" & vbCrLf &
               "FROM TblEsalSarf " & vbCrLf &
               "WHERE DocumentType=9" & vbCrLf & vbCrLf &
                "SET IDENTITY_INSERT TblEsalSarfNo OFF;" & vbCrLf & vbCrLf &
               "DELETE FROM TblEsalSarf WHERE DocumentType=9;" & vbCrLf


            ' Sends the whole three-part batch in one call and replaces ERR with its result, so
            ' document-number text is no longer in ERR. A blank result leaves the fallback below
            ' unused.
            ERR = OBJ.SqlCommand(Sql, True)
            ' Any non-blank result from the full-column batch triggers a second attempt with a
            ' reduced column list. Nothing is checked about how much of the first batch ran.
            If ERR.Trim <> "" Then

                ' Repeats the same three moves with the same DocumentType filters, IDENTITY_INSERT
                ' pairs and deletes. It leaves TreeCostID, CurrEsalAlQema and CurrEsalAlkhasm out
                ' of both the INSERT and SELECT lists, so TblEsal supplies whatever it defines for
                ' those columns on the moved rows. The Sarf part still carries FatoraMasrofID.
                Sql = vbCrLf & vbCrLf & "INSERT INTO TblEsal (EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
                  "                     TreeID_ma, TreeID_da,  EsalNote, SaveUser, SaveDate, SaveTime," & vbCrLf &
                          "                     EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf)" & vbCrLf &
                  "SELECT EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
                  "       TreeID_ma, TreeID_da,  EsalNote, SaveUser, SaveDate, SaveTime," & vbCrLf &
                  "       EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf" & vbCrLf & vbCrLf &
                  "FROM TblEsalQabd " & vbCrLf &
                  "WHERE DocumentType=8" & vbCrLf & vbCrLf &
                    "SET IDENTITY_INSERT TblEsalQabdNo ON;" & vbCrLf & vbCrLf &
                  "INSERT INTO TblEsalQabdNo (EsalID, SaveUSer)" & vbCrLf &
                  "SELECT EsalID, SaveUSer" & vbCrLf &
                  "FROM TblEsalQabd " & vbCrLf &
                  "WHERE DocumentType=8" & vbCrLf & vbCrLf &
                  "SET IDENTITY_INSERT TblEsalQabdNo OFF;" & vbCrLf & vbCrLf &
                  "DELETE FROM TblEsalQabd WHERE DocumentType=8;" & vbCrLf & vbCrLf & vbCrLf &
                   "---------------------------------------------------" & vbCrLf & vbCrLf &
                  "INSERT INTO TblEsal (EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
                  "                     TreeID_ma, TreeID_da,  EsalNote, SaveUser, SaveDate, SaveTime," & vbCrLf &
                    "                     EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf)" & vbCrLf &
                  "SELECT EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
                  "       TreeID_ma, TreeID_da,  EsalNote, SaveUser, SaveDate, SaveTime," & vbCrLf &
                  "       EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf" & vbCrLf & vbCrLf &
                  "FROM TblEsalTahweel " & vbCrLf &
                  "WHERE DocumentType=12" & vbCrLf & vbCrLf &
                    "SET IDENTITY_INSERT TblEsalTahweelNo ON;" & vbCrLf & vbCrLf &
                  "INSERT INTO TblEsalTahweelNo (EsalID, SaveUSer)" & vbCrLf &
                  "SELECT EsalID, SaveUSer" & vbCrLf &
                  "FROM TblEsalTahweel " & vbCrLf &
                  "WHERE DocumentType=12" & vbCrLf & vbCrLf &
                  "SET IDENTITY_INSERT TblEsalTahweelNo OFF;" & vbCrLf & vbCrLf &
                  "DELETE FROM TblEsalTahweel WHERE DocumentType=12;" & vbCrLf & vbCrLf & vbCrLf &
                   "---------------------------------------------------" & vbCrLf & vbCrLf &
                  vbCrLf & vbCrLf &
                  "INSERT INTO TblEsal ( EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
                  "                     TreeID_ma, TreeID_da,  EsalNote, SaveUser, SaveDate, SaveTime," & vbCrLf &
                    "                     EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, FatoraMasrofID, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf)" & vbCrLf & vbCrLf &
                  "SELECT  EsalID, QaidID, DocumentType, FatoraID, FatoraType, DocumentDate," & vbCrLf &
                  "        TreeID_ma, TreeID_da,  EsalNote, SaveUser, SaveDate, SaveTime," & vbCrLf &
                  "        EditUser, EditDate, EditTime," & vbCrLf &
                          "                         DeleteUser, DeleteDate, DeleteTime, Del, TreeCostID_ma, TreeCostID_da, FatoraMasrofID, EsalAlQema, EsalAlkhasm, CurrID, CurrSarf" & vbCrLf & vbCrLf &
                  "FROM TblEsalSarf " & vbCrLf &
                  "WHERE DocumentType=9" & vbCrLf & vbCrLf &
                    "SET IDENTITY_INSERT TblEsalSarfNo ON;" & vbCrLf & vbCrLf &
                  "INSERT INTO TblEsalSarfNo (EsalID, SaveUSer)" & vbCrLf &
                  "SELECT EsalID, SaveUSer" & vbCrLf &
                  "FROM TblEsalSarf " & vbCrLf &
                  "WHERE DocumentType=9" & vbCrLf & vbCrLf &
                  "SET IDENTITY_INSERT TblEsalSarfNo OFF;" & vbCrLf & vbCrLf &
                  "DELETE FROM TblEsalSarf WHERE DocumentType=9;" & vbCrLf

                ' Overwrites ERR with the fallback's result. The first batch's text is discarded,
                ' and only the fallback outcome reaches the report below.
                ERR = OBJ.SqlCommand(Sql, True)

            End If

            ' Points each receipt DocumentType at its own number table: 8 to TblEsalQabdNo, 9 to
            ' TblEsalSarfNo and 12 to TblEsalTahweelNo. These updates run whatever ERR holds from
            ' the move, and their results are appended so they join the same report.
            ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblEsalQabdNo' WHERE DocumentType=8; ", True)
            ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblEsalSarfNo' WHERE DocumentType=9; ", True)
            ERR = ERR & vbCrLf & OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblEsalTahweelNo' WHERE DocumentType=12; ", True)

            ' The drops do not depend on ERR either. Each table is dropped only when it holds no
            ' rows, so rows that were not moved stay where they are.
            ERR = ERR & vbCrLf & OBJ.SqlCommand("IF NOT EXISTS (SELECT 1 FROM TblEsalQabd) DROP TABLE TblEsalQabd; ", True)
            ERR = ERR & vbCrLf & OBJ.SqlCommand("IF NOT EXISTS (SELECT 1 FROM TblEsalSarf) DROP TABLE TblEsalSarf; ", True)
            ERR = ERR & vbCrLf & OBJ.SqlCommand("IF NOT EXISTS (SELECT 1 FROM TblEsalTahweel) DROP TABLE TblEsalTahweel; ", True)

            ' Reports the move, repointing and drop results together. Unlike the two earlier
            ' reports, it does not depend on ToDec(User, Nothing).
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmLogin.DocumentType_Currency_Insert", Me, MessageBoxIcon.Exclamation)
            End If


        End If
        End If

        ' Holds one batch that creates missing indexes. Each CREATE INDEX is guarded by a lookup
        ' in sys.indexes on both the index name and the table's object_id, so repeated calls leave
        ' existing indexes as they are.
        Dim SqlAddNew As String

        ' SET NOCOUNT ON stops row-count messages for the batch. The first groups check only
        ' whether the index name exists, so their tables and every listed key and INCLUDE column
        ' must exist for the CREATE INDEX to succeed. The hospital group also requires the table
        ' through OBJECT_ID and each column through COL_LENGTH. On a database without those tables
        ' or columns, those indexes are skipped instead of attempted. An index already present
        ' under one of these names is kept even if its columns differ.
        SqlAddNew = vbCrLf & vbCrLf & "SET NOCOUNT ON;" & vbCrLf & vbCrLf &
        vbCrLf &
        "/* ===============================" & vbCrLf &
        "   TblQaid (Del موجود)" & vbCrLf &
        "================================*/" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblQaid_DocType_DocID' AND object_id=OBJECT_ID('dbo.TblQaid'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblQaid_DocType_DocID" & vbCrLf &
        "  ON dbo.TblQaid(DocumentType, DocumentID)" & vbCrLf &
        "  INCLUDE (TreeID, TreeCostID, GarmetraAmalID, CurrID, Del, DocumentWait, ma, da, Currma, Currda);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblQaid_TreeID' AND object_id=OBJECT_ID('dbo.TblQaid'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblQaid_TreeID" & vbCrLf &
        "  ON dbo.TblQaid(TreeID)" & vbCrLf &
        "  INCLUDE (TreeCostID, GarmetraAmalID, CurrID, Del, DocumentType, DocumentID, DocumentWait);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblQaid_TreeCostID' AND object_id=OBJECT_ID('dbo.TblQaid'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblQaid_TreeCostID" & vbCrLf &
        "  ON dbo.TblQaid(TreeCostID)" & vbCrLf &
        "  INCLUDE (TreeID, GarmetraAmalID, CurrID, Del, DocumentType, DocumentID, DocumentWait);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblQaid_GarmetraAmalID' AND object_id=OBJECT_ID('dbo.TblQaid'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblQaid_GarmetraAmalID" & vbCrLf &
        "  ON dbo.TblQaid(GarmetraAmalID)" & vbCrLf &
        "  INCLUDE (TreeID, TreeCostID, CurrID, Del, DocumentType, DocumentID, DocumentWait);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblQaid_CurrID' AND object_id=OBJECT_ID('dbo.TblQaid'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblQaid_CurrID" & vbCrLf &
        "  ON dbo.TblQaid(CurrID)" & vbCrLf &
        "  INCLUDE (DocumentType, DocumentID, TreeID, TreeCostID, Del, DocumentWait);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        vbCrLf &
        "/* ===============================" & vbCrLf &
        "   TblQaidNo (Del موجود)" & vbCrLf &
        "================================*/" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblQaidNo_QaidID' AND object_id=OBJECT_ID('dbo.TblQaidNo'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblQaidNo_QaidID" & vbCrLf &
        "  ON dbo.TblQaidNo(QaidID)" & vbCrLf &
        "  INCLUDE (DocumentType, DocumentID, DocumentDate, DocumentNo, Del, DocumentWait);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblQaidNo_DocType_DocID' AND object_id=OBJECT_ID('dbo.TblQaidNo'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblQaidNo_DocType_DocID" & vbCrLf &
        "  ON dbo.TblQaidNo(DocumentType, DocumentID)" & vbCrLf &
        "  INCLUDE (QaidID, DocumentDate, DocumentNo, Del, DocumentWait);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        vbCrLf &
        "/* ===============================" & vbCrLf &
        "   TblFatora (Del موجود)" & vbCrLf &
        "================================*/" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblFatora_FatoraID_DocType' AND object_id=OBJECT_ID('dbo.TblFatora'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblFatora_FatoraID_DocType" & vbCrLf &
        "  ON dbo.TblFatora(FatoraID, DocumentType)" & vbCrLf &
        "  INCLUDE (QaidID, TreeID, TreeCostID, GarmetraAmalID, StoreID, CurrID, DocumentDate, Del, DocumentWait);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblFatora_QaidID' AND object_id=OBJECT_ID('dbo.TblFatora'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblFatora_QaidID" & vbCrLf &
        "  ON dbo.TblFatora(QaidID)" & vbCrLf &
        "  INCLUDE (FatoraID, DocumentType, DocumentDate, Del);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblFatora_DocType_DocDate' AND object_id=OBJECT_ID('dbo.TblFatora'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblFatora_DocType_DocDate" & vbCrLf &
        "  ON dbo.TblFatora(DocumentType, DocumentDate)" & vbCrLf &
        "  INCLUDE (FatoraID, QaidID, TreeID, TreeCostID, StoreID, CurrID, Del, DocumentWait);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblFatora_TreeID' AND object_id=OBJECT_ID('dbo.TblFatora'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblFatora_TreeID" & vbCrLf &
        "  ON dbo.TblFatora(TreeID)" & vbCrLf &
        "  INCLUDE (FatoraID, DocumentType, DocumentDate, Del);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblFatora_TreeCostID' AND object_id=OBJECT_ID('dbo.TblFatora'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblFatora_TreeCostID" & vbCrLf &
        "  ON dbo.TblFatora(TreeCostID)" & vbCrLf &
        "  INCLUDE (FatoraID, DocumentType, DocumentDate, Del);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        vbCrLf &
        "/* ===============================" & vbCrLf &
        "   TblFatoraHaraka (Del غير موجود)" & vbCrLf &
        "================================*/" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblFatoraHaraka_FatoraID_DocType' AND object_id=OBJECT_ID('dbo.TblFatoraHaraka'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblFatoraHaraka_FatoraID_DocType" & vbCrLf &
        "  ON dbo.TblFatoraHaraka(FatoraID, DocumentType)" & vbCrLf &
        "  INCLUDE (ItemID, StoreID, TreeCostID, GarmetraAmalID, Kmia, KmiaPay, KmiaShra, Sum, CurrID, HideRow);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblFatoraHaraka_ItemID' AND object_id=OBJECT_ID('dbo.TblFatoraHaraka'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblFatoraHaraka_ItemID" & vbCrLf &
        "  ON dbo.TblFatoraHaraka(ItemID)" & vbCrLf &
        "  INCLUDE (FatoraID, DocumentType, StoreID, Kmia, Sum, HideRow);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblFatoraHaraka_StoreID_ItemID' AND object_id=OBJECT_ID('dbo.TblFatoraHaraka'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblFatoraHaraka_StoreID_ItemID" & vbCrLf &
        "  ON dbo.TblFatoraHaraka(StoreID, ItemID)" & vbCrLf &
        "  INCLUDE (FatoraID, DocumentType, Kmia, Sum, HideRow);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblFatoraHaraka_TreeCostID' AND object_id=OBJECT_ID('dbo.TblFatoraHaraka'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblFatoraHaraka_TreeCostID" & vbCrLf &
        "  ON dbo.TblFatoraHaraka(TreeCostID)" & vbCrLf &
        "  INCLUDE (FatoraID, DocumentType, ItemID, StoreID, Kmia, Sum, HideRow);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        vbCrLf &
        "/* ===============================" & vbCrLf &
        "   TblEsal (Del موجود)" & vbCrLf &
        "================================*/" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblEsal_EsalID_DocType' AND object_id=OBJECT_ID('dbo.TblEsal'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblEsal_EsalID_DocType" & vbCrLf &
        "  ON dbo.TblEsal(EsalID, DocumentType)" & vbCrLf &
        "  INCLUDE (QaidID, DocumentDate, CurrID, TreeCostID, GarmetraAmalID, Del);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblEsal_QaidID' AND object_id=OBJECT_ID('dbo.TblEsal'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblEsal_QaidID" & vbCrLf &
        "  ON dbo.TblEsal(QaidID)" & vbCrLf &
        "  INCLUDE (EsalID, DocumentType, DocumentDate, CurrID, Del);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblEsal_DocType_DocDate' AND object_id=OBJECT_ID('dbo.TblEsal'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblEsal_DocType_DocDate" & vbCrLf &
        "  ON dbo.TblEsal(DocumentType, DocumentDate)" & vbCrLf &
        "  INCLUDE (EsalID, QaidID, CurrID, TreeCostID, GarmetraAmalID, Del);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        vbCrLf &
        "/* ===============================" & vbCrLf &
        "   TblTree (لا نعمل Index على TreeNum لأنه nvarchar(max))" & vbCrLf &
        "================================*/" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblTree_TreeParentID' AND object_id=OBJECT_ID('dbo.TblTree'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblTree_TreeParentID" & vbCrLf &
        "  ON dbo.TblTree(TreeParentID)" & vbCrLf &
        "  INCLUDE (TreeLevel, HideTree);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblTree_TreeCostID' AND object_id=OBJECT_ID('dbo.TblTree'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblTree_TreeCostID" & vbCrLf &
        "  ON dbo.TblTree(TreeCostID)" & vbCrLf &
        "  INCLUDE (HideTree);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        vbCrLf &
        "/* ===============================" & vbCrLf &
        "   TblTreeCost (Del موجود)" & vbCrLf &
        "================================*/" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblTreeCost_TreeCostTreeID' AND object_id=OBJECT_ID('dbo.TblTreeCost'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblTreeCost_TreeCostTreeID" & vbCrLf &
        "  ON dbo.TblTreeCost(TreeCostTreeID)" & vbCrLf &
        "  INCLUDE (Del, HideTreeCost);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        vbCrLf &
        "/* ===============================" & vbCrLf &
        "   TblItem (Del موجود) + Barcode/Unity/StoreItem" & vbCrLf &
        "================================*/" & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblItem_ItemTreeID' AND object_id=OBJECT_ID('dbo.TblItem'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblItem_ItemTreeID" & vbCrLf &
        "  ON dbo.TblItem(ItemTreeID)" & vbCrLf &
        "  INCLUDE (ItemSar, ItemSarJ, ItemCost, ItemMelsavel, Del);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblBarcode_ItemID' AND object_id=OBJECT_ID('dbo.TblBarcode'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblBarcode_ItemID" & vbCrLf &
        "  ON dbo.TblBarcode(ItemID)" & vbCrLf &
        "  INCLUDE (BarcodeUnitID, BarcodeSale);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblUnity_ItemID' AND object_id=OBJECT_ID('dbo.TblUnity'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblUnity_ItemID" & vbCrLf &
        "  ON dbo.TblUnity(ItemID)" & vbCrLf &
        "  INCLUDE (UnitKmia, UnitSar, UnitDefult);" & vbCrLf &
        "END" & vbCrLf & vbCrLf & vbCrLf &
        "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblStoreItem_StoreID_ItemID' AND object_id=OBJECT_ID('dbo.TblStoreItem'))" & vbCrLf &
        "BEGIN" & vbCrLf &
        "  CREATE INDEX IX_TblStoreItem_StoreID_ItemID" & vbCrLf &
        "  ON dbo.TblStoreItem(StoreID, ItemID)" & vbCrLf &
        "  INCLUDE (StoreMelsavel);" & vbCrLf &
        "END" & vbCrLf &
        "/* ===============================" & vbCrLf &
        "   Hospital performance indexes" & vbCrLf &
        "================================*/" & vbCrLf &
            "IF OBJECT_ID('dbo.TblSick') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','SickNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','Del') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','TreeID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','ComNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','EmpID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','ChPrivate') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','ChCompany') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','PriceExamNo') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblSick_SickNo_Del' AND object_id=OBJECT_ID('dbo.TblSick'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblSick_SickNo_Del ON dbo.TblSick(SickNo, Del) INCLUDE (TreeID, ComNo, EmpID, ChPrivate, ChCompany, PriceExamNo);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblSick') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','Mobile') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','Del') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','SickNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','TreeID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','ComNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','EmpID') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblSick_Mobile_Del' AND object_id=OBJECT_ID('dbo.TblSick'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblSick_Mobile_Del ON dbo.TblSick(Mobile, Del) INCLUDE (SickNo, TreeID, ComNo, EmpID);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblSick') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','EmpID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','Del') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','SickNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','TreeID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblSick','ComNo') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblSick_EmpID_Del' AND object_id=OBJECT_ID('dbo.TblSick'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblSick_EmpID_Del ON dbo.TblSick(EmpID, Del) INCLUDE (SickNo, TreeID, ComNo);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblKhedma') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','FatoraID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','Del') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','QaidID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','SickNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','EnterNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','EiadaNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','DocNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','ComNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','SaveDate') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblKhedma_FatoraID_Del' AND object_id=OBJECT_ID('dbo.TblKhedma'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblKhedma_FatoraID_Del ON dbo.TblKhedma(FatoraID, Del) INCLUDE (QaidID, SickNo, EnterNo, EiadaNo, DocNo, ComNo, SaveDate);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblKhedma') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','SickNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','EnterNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','Del') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','FatoraID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','QaidID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','EiadaNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','DocNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','ComNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','SaveDate') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblKhedma_Sick_Enter_Del' AND object_id=OBJECT_ID('dbo.TblKhedma'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblKhedma_Sick_Enter_Del ON dbo.TblKhedma(SickNo, EnterNo, Del) INCLUDE (FatoraID, QaidID, EiadaNo, DocNo, ComNo, SaveDate);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblKhedma') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','EiadaNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','DocNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','SaveDate') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','Del') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','FatoraID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','SickNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','EnterNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblKhedma','ComNo') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblKhedma_Eiada_Doc_Date_Del' AND object_id=OBJECT_ID('dbo.TblKhedma'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblKhedma_Eiada_Doc_Date_Del ON dbo.TblKhedma(EiadaNo, DocNo, SaveDate, Del) INCLUDE (FatoraID, SickNo, EnterNo, ComNo);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblFatoraHaraka') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblFatoraHaraka','EiadaNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblFatoraHaraka','DocNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblFatoraHaraka','FatoraID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblFatoraHaraka','DocumentType') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblFatoraHaraka','ItemID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblFatoraHaraka','Sum') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblFatoraHaraka','Almadfo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblFatoraHaraka','SumAlmadfo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblFatoraHaraka','HideRow') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblFatoraHaraka_HospitalEiadaDoc' AND object_id=OBJECT_ID('dbo.TblFatoraHaraka'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblFatoraHaraka_HospitalEiadaDoc ON dbo.TblFatoraHaraka(EiadaNo, DocNo) INCLUDE (FatoraID, DocumentType, ItemID, Sum, Almadfo, SumAlmadfo, HideRow);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblEwa') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblEwa','SickNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblEwa','FileExit') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblEwa','Del') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblEwa','EnterNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblEwa','EiadaNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblEwa','DocNo') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblEwa_Sick_FileExit_Del' AND object_id=OBJECT_ID('dbo.TblEwa'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblEwa_Sick_FileExit_Del ON dbo.TblEwa(SickNo, FileExit, Del) INCLUDE (EnterNo, EiadaNo, DocNo);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblDoctor') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblDoctor','DocNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblDoctor','TreeID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblDoctor','PriceNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblDoctor','PriceExamNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblDoctor','DocNisba') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblDoctor','DocCallNisba') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblDoctor_DocNo' AND object_id=OBJECT_ID('dbo.TblDoctor'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblDoctor_DocNo ON dbo.TblDoctor(DocNo) INCLUDE (TreeID, PriceNo, PriceExamNo, DocNisba, DocCallNisba);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblEiada') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblEiada','EiadaNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblEiada','TreeID') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblEiada','MostatmerNum') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblEiada','MostatmerNisba') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblEiada_EiadaNo' AND object_id=OBJECT_ID('dbo.TblEiada'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblEiada_EiadaNo ON dbo.TblEiada(EiadaNo) INCLUDE (TreeID, MostatmerNum, MostatmerNisba);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblNisba') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblNisba','DocNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblNisba','EiadaNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblNisba','ExamNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblNisba','Alnisba') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblNisba_Doc_Eiada_Exam' AND object_id=OBJECT_ID('dbo.TblNisba'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblNisba_Doc_Eiada_Exam ON dbo.TblNisba(DocNo, EiadaNo, ExamNo) INCLUDE (Alnisba);" & vbCrLf &
            "END" & vbCrLf & vbCrLf &
            "IF OBJECT_ID('dbo.TblPriceExam') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblPriceExam','PriceExamNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblPriceExam','EiadaNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblPriceExam','ExamNo') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblPriceExam','DocNisba') IS NOT NULL" & vbCrLf &
            "   AND COL_LENGTH('dbo.TblPriceExam','ComNisba') IS NOT NULL" & vbCrLf &
            "   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_TblPriceExam_Price_Eiada_Exam' AND object_id=OBJECT_ID('dbo.TblPriceExam'))" & vbCrLf &
            "BEGIN" & vbCrLf &
            "  CREATE INDEX IX_TblPriceExam_Price_Eiada_Exam ON dbo.TblPriceExam(PriceExamNo, EiadaNo, ExamNo) INCLUDE (DocNisba, ComNisba);" & vbCrLf &
            "END" & vbCrLf

        ' Replaces ERR with the index batch's result and does not report it. After the method
        ' returns, ERR holds only this batch's text, and earlier results are gone.
        ERR = OBJ.SqlCommand(SqlAddNew, True)
        ' Runs last, after every data, schema and index change in this method, whether or not the
        ' upgrade block ran.
        VelratoReadOnlyDataLoader.ClearSessionCache()
    End Sub

End Class
