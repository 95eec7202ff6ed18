' Handles a forced logout when the user's session is replaced elsewhere, adjusts how often the
' session is polled, and connects the main form's ribbon buttons to their screens. On logout,
' HandleSingleSessionReplaced stops both timers, drops the session, shows a message that closes
' itself, and writes a history entry. It then queues ReturnToLoginAfterSessionReplaced, which
' clears cached data, closes the other forms and starts a new login. ApplyAdaptiveSessionPoll
' resets LogoutTimer's interval only while that timer is enabled. The ribbon handlers reuse a
' matching open window when one exists; otherwise they set a document type number and show a new
' form through ShowWorkspaceAwareForm or ShowFatoraFromMain.
Imports TelvaBex.Finance.Services
Imports TelvaBex.Finance.Services.Produce
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraTreeList

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Single Session Logout"
    ''' <summary>جلسة المستخدم استُبدلت: سجّل خروجاً نظيفاً محلياً ثم عُد لنافذة الدخول لتسجيل الدخول مجدداً يدوياً.</summary>
    Private Sub HandleSingleSessionReplaced(place As String)
        ' Both timers are disabled first, so neither ticks again while the message is up or during
        ' the return to login. With LogoutTimer off, ApplyAdaptiveSessionPoll also does nothing
        ' from here on.
        LogoutTimer.Enabled = False
        IdleLogoutTimer.Enabled = False
        ' Runs before the dialog, so the session is dropped even if the message box throws and the
        ' empty Catch swallows the error.
        SilaUserSingleSession.Forget()
        ' The dialog sits inside a Try with an empty Catch, so a display failure cannot stop the
        ' history entry or the return to the login screen.
        Try
            Dim arg As New XtraMessageBoxArgs()
            ' The box closes itself after 5000 ms and shows a countdown on OK. An unattended
            ' machine therefore continues to the login screen without waiting for a click.
            arg.AutoCloseOptions.Delay = 5000
            arg.AutoCloseOptions.ShowTimerOnDefaultButton = True
            arg.Caption = "الأمـان"
            arg.Buttons = {System.Windows.Forms.DialogResult.OK}
            arg.Icon = DevExpress.Utils.Drawing.Helpers.StockIconHelper.GetWindows8AssociatedIcon(System.Drawing.SystemIcons.Information)
            ' The place argument appears in parentheses at the end of the first line, followed by
            ' a CRLF and the instruction to sign in again.
            arg.Text = "تم الدخول بهذا المستخدم من جهاز آخر أو من سيلا ويب (" & place & ")." & vbCrLf &
                       "سجّل الدخول من جديد للمتابعة على هذا الجهاز."
            XtraMessageBox.Show(arg)
        Catch
        End Try
        ' The entry is written after the message box closes, which can be up to five seconds
        ' later. Now therefore records when the box closed, not when the replacement was detected.
        SetUserHistory(0, 0, "تسجيل الخروج", "خروج تلقائي: دخل المستخدم [ " & UserCaption & " ] من " & place & " عند الساعة: " & Now & " ")
        ' The kicked user is no longer logged in, so fall back to the login screen.
        If Not Me.IsDisposed Then Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf ReturnToLoginAfterSessionReplaced))
    End Sub

    ''' <summary>يُعيد فتح نافذة دخول المستخدمين بعد خروج عن بُعد/قسري.</summary>
    Private Sub ReturnToLoginAfterSessionReplaced()
        ' This method runs through BeginInvoke, so the form may have been disposed between queuing
        ' the call and the message loop running it.
        If Me.IsDisposed Then Return
        ' Clear the session read cache so the reopened login / company form shows fresh data.
        VelratoReadOnlyDataLoader.ClearSessionCache()
        Try
            ' ToList takes a snapshot first, because each Close removes a form from OpenForms and
            ' changing the live collection during enumeration would throw. Only the main form and
            ' the company-choosing form stay open. Any error is swallowed, so a form that fails to
            ' close does not block reauthentication.
            For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                If f IsNot Me AndAlso f IsNot My.Forms.m_FrmChoseCombany Then f.Close()
            Next
        Catch
        End Try
        ' The flag is cleared before reauthenticating, so its value from the session that was
        ' logged out does not carry into the next login.
        ShiftExitPromptHandled = False
        ' Called last, after the cache is cleared and the other forms are closed, so the login
        ' flow starts from that reset state.
        VelratoStartupCoordinator.Reauthenticate(Me)
    End Sub

    ''' <summary>
    ''' Recomputes the LogoutTimer interval from four inputs: whether the cloud is reachable, how
    ''' long the user has been idle, how long polling has run, and how long ago the last session
    ''' signal arrived. The policy object picks the value.
    ''' </summary>
    Private Sub ApplyAdaptiveSessionPoll()
        ' If any call throws, the empty Catch leaves the current interval in place.
        Try
            If Me.IsDisposed OrElse Not LogoutTimer.Enabled Then Return
            ' The cloud counts as reachable when the runtime reports online, or when the
            ' desk-slimming flag is cached as on for the current SQL connection string.
            Dim cloudReachable = (SilaCloudRuntime.IsOnline OrElse VelratoServiceJobClient.DeskSlimmingCachedOn(OBJ.SQLconn.ConnectionString))
            Dim nowUtc = DateTime.UtcNow
            ' A _lastSessionSignalUtc that equals Nothing (the default DateTime) means no signal
            ' has arrived yet, and Long.MaxValue stands for "never". For example, a signal 90
            ' seconds ago gives 90000. CLng rounds the fractional milliseconds.
            Dim msSinceSignal = If(_lastSessionSignalUtc = Nothing, Long.MaxValue,
                CLng((nowUtc - _lastSessionSignalUtc).TotalMilliseconds))
            Dim idleMs = VelratoIdleLogout.IdleMilliseconds()
            ' The third argument is the number of milliseconds since polling started, measured
            ' from _sessionPollStartUtc.
            Dim interval = VelratoDeskQuietPolicy.SessionPollInterval(cloudReachable, idleMs,
                CLng((nowUtc - _sessionPollStartUtc).TotalMilliseconds), msSinceSignal)
            ' The interval is assigned only when it differs, so repeated calls with the same
            ' result leave the timer untouched.
            If LogoutTimer.Interval <> interval Then LogoutTimer.Interval = interval
        Catch
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The timer stops on its first tick and does nothing else, so each Start produces at most one
    ''' tick.
    ''' </summary>
    Private Sub CheacUpdateTimer_Tick(sender As Object, e As EventArgs) Handles CheckUpdateTimer.Tick
        CheckUpdateTimer.Stop()
    End Sub

    Private Sub CheackConnectionTimer_Tick(sender As Object, e As EventArgs) Handles CheackConnectionTimer.Tick
    End Sub
#Region "Icons and Forms"
#Region "Accounts"

    ''' <summary>
    ''' Each account button passes its own item name as a string key to SilaAccountScreens.OpenCard,
    ''' together with ShowWorkspaceAwareForm as the routine that shows the resulting form.
    ''' </summary>
    Private Sub BarCustomer_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarCustomer.ItemClick
        SilaAccountScreens.OpenCard(Me, "BarCustomer", AddressOf ShowWorkspaceAwareForm)
    End Sub
    Private Sub BarSupplier_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSupplier.ItemClick
        SilaAccountScreens.OpenCard(Me, "BarSupplier", AddressOf ShowWorkspaceAwareForm)
    End Sub
    Private Sub BarEmployee_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarEmployee.ItemClick
        SilaAccountScreens.OpenCard(Me, "BarEmployee", AddressOf ShowWorkspaceAwareForm)
    End Sub
    Private Sub BarMasrof_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarMasrof.ItemClick
        SilaAccountScreens.OpenCard(Me, "BarMasrof", AddressOf ShowWorkspaceAwareForm)
    End Sub
    Private Sub BarKhazena_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarKhazena.ItemClick
        SilaAccountScreens.OpenCard(Me, "BarKhazena", AddressOf ShowWorkspaceAwareForm)
    End Sub
    ''' <summary>
    ''' The handler name ends in _1, but the key passed is still "BarBank".
    ''' </summary>
    Private Sub BarBank_ItemClick_1(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBank.ItemClick
        SilaAccountScreens.OpenCard(Me, "BarBank", AddressOf ShowWorkspaceAwareForm)
    End Sub
    Private Sub BarMandob_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarMandob.ItemClick
        SilaAccountScreens.OpenCard(Me, "BarMandob", AddressOf ShowWorkspaceAwareForm)
    End Sub
    Private Sub BarOtherMaden_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarOtherMaden.ItemClick
        SilaAccountScreens.OpenCard(Me, "BarOtherMaden", AddressOf ShowWorkspaceAwareForm)
    End Sub
    Private Sub BarOtherDaen_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarOtherDaen.ItemClick
        SilaAccountScreens.OpenCard(Me, "BarOtherDaen", AddressOf ShowWorkspaceAwareForm)
    End Sub
    ''' <summary>
    ''' A new instance is built only so its Name and Text can be compared with the open forms. A
    ''' form matching both is restored to Normal, brought forward and reused, and the unused
    ''' instance is disposed without being shown.
    ''' </summary>
    Private Sub BarCustomerGroup_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarCustomerGroup.ItemClick
        Dim fr As New FrmCustomerGroups
        For Each frm As Form In My.Application.OpenForms
            If frm.Name = fr.Name And fr.Text = frm.Text Then
                frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                ' Bring form to front
                frm.TopMost = True
                ' Setting TopMost to True and then straight back to False brings the form to the
                ' front without leaving it pinned above other windows.
                frm.TopMost = False
                fr.Dispose()
                Exit Sub
            End If
        Next
        ' Reached only when no open form matched, so each caption gets at most one window.
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
#End Region

#Region "Item"
    Private Sub BarItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItem.ItemClick
        Dim fr As New FrmItem
        For Each frm As Form In My.Application.OpenForms
            If frm.Name = fr.Name And fr.Text = frm.Text Then
                frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                ' Bring form to front
                frm.TopMost = True
                frm.TopMost = False
                fr.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarItemJard_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItemJard.ItemClick
        Dim fr As New FrmItemJard
        For Each frm As Form In My.Application.OpenForms
            If frm.Name = fr.Name And fr.Text = frm.Text Then
                frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                ' Bring form to front
                frm.TopMost = True
                frm.TopMost = False
                fr.Dispose()
                Exit Sub
            End If
        Next
        ' The type number and table name are set after the duplicate check. A reused window
        ' therefore keeps whatever values it already had.
        fr.FormType_Number = 7
        fr.TblFatoraNo = "TblFatoraJardNo"
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarItemJardMemo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItemJardMemo.ItemClick
        ' Delegates to ShowItemJardMemoFromMain with a fixed caption and the same default
        ' arguments on every click.
        ShowItemJardMemoFromMain("مذكرة الجرد", False, 0, 0, Nothing)
    End Sub
    Private Sub BarItemHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItemHaraka.ItemClick
        Dim fr As New FrmItemHaraka
        ' ActivateOpenTab looks for an open tab with the same Name and Text. When it returns True,
        ' the new instance is disposed unshown; otherwise the instance is shown as usual.
        If ActivateOpenTab(fr.Name, fr.Text, Nothing, AddressOf fr.RefreshCurrentRecordOpen) Then fr.Dispose() : Exit Sub
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarFatoraHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraHaraka.ItemClick
        Dim fr As New FrmFatoraHaraka
        If ActivateOpenTab(fr.Name, fr.Text, Nothing, AddressOf fr.RefreshCurrentRecordOpen) Then fr.Dispose() : Exit Sub
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarMakhzonHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarMakhzonHaraka.ItemClick
        Dim fr As New FrmMakhzonHaraka
        If ActivateOpenTab(fr.Name, fr.Text, Nothing, AddressOf fr.RefreshCurrentRecordOpen) Then fr.Dispose() : Exit Sub
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarItemMelsavel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItemMelsavel.ItemClick
        Dim fr As New FrmMakhzonMelsavel
        If ActivateOpenTab(fr.Name, fr.Text, Nothing, AddressOf fr.RefreshCurrentRecordOpen) Then fr.Dispose() : Exit Sub
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
#End Region

#Region "Esal"
    ''' <summary>
    ''' Matches on form type and FormType_Number rather than on Name and Text, so each type number
    ''' passed here gets its own FrmEsal window. No instance is created unless there is no match.
    ''' </summary>
    Private Sub OpenEsalForm(formTypeNumber As Integer)
        For Each frm As Form In My.Application.OpenForms
            Dim f = TryCast(frm, FrmEsal)
            If f IsNot Nothing AndAlso f.FormType_Number = formTypeNumber Then
                f.WindowState = FormWindowState.Normal
                f.TopMost = True
                f.TopMost = False
                Exit Sub
            End If
        Next
        Dim fr As New FrmEsal
        fr.Text = ""
        fr.FormType_Number = formTypeNumber
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    ''' <summary>
    ''' Always opens a new window, with no duplicate check. Nothing happens when treeId is zero or
    ''' negative.
    ''' </summary>
    Friend Sub OpenEsalForAccount(formType As Integer, treeId As Long)
        If treeId > 0 Then
            Dim fr As New FrmEsal() With {.FormType_Number = formType, .TempTreeID = treeId}
            fr.Text = ""
            ShowWorkspaceAwareForm(fr, Me)
        End If
    End Sub
    Private Sub BarEsalQabd_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarEsalQabd.ItemClick
        ' The three buttons differ only in the type number passed to OpenEsalForm: 8, 9 and 12.
        OpenEsalForm(8)
    End Sub
    Private Sub BarEsalSarf_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarEsalSarf.ItemClick
        OpenEsalForm(9)
    End Sub
    Private Sub BarEsalTahweel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarEsalTahweel.ItemClick
        OpenEsalForm(12)
    End Sub
#End Region

#Region "Qaid"

    ''' <summary>
    ''' Both settlement buttons open a new FrmQaidMaly with type 11 and no duplicate check. They
    ''' differ only in the BarQaidTaswya_Type string.
    ''' </summary>
    Private Sub BarQaidTaswya_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarQaidTaswya.ItemClick
        Dim fr As New FrmQaidMaly
        fr.BarQaidTaswya = True
        fr.BarQaidTaswya_Type = "QaidTaswyaKhazena"
        fr.FormType_Number = 11
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarQaidTaswyaCard_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarQaidTaswyaCard.ItemClick
        Dim fr As New FrmQaidMaly
        fr.BarQaidTaswya = True
        fr.BarQaidTaswya_Type = "QaidTaswyaCard"
        fr.FormType_Number = 11
        ShowWorkspaceAwareForm(fr, Me)
    End Sub

#End Region

#Region "Store"
    Private Sub BarCurrencyEsalShra_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarCurrencyEsalShra.ItemClick
        ' When PermissionLicenseAllowed returns False, the handler exits before any form is
        ' created. The two currency buttons then differ only in type number: 19 here and 20 below.
        If PermissionLicenseAllowed("BarCurrencyEsalShra", True) = False Then Exit Sub
        Dim fr As New FrmCurrencyEsal
        fr.Text = ""
        fr.FormType_Number = 19
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarCurrencyEsalPay_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarCurrencyEsalPay.ItemClick
        If PermissionLicenseAllowed("BarCurrencyEsalPay", True) = False Then Exit Sub
        Dim fr As New FrmCurrencyEsal
        fr.Text = ""
        fr.FormType_Number = 20
        ShowWorkspaceAwareForm(fr, Me)
    End Sub

#End Region


#Region "Fatora"

#Region "Esal Haraka"
    Private Sub BarEsalHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarEsalHaraka.ItemClick
        Dim fr As New FrmEsalHaraka
        ' Uses the same ActivateOpenTab reuse pattern as the movement screens above.
        If ActivateOpenTab(fr.Name, fr.Text, Nothing, AddressOf fr.RefreshCurrentRecordOpen) Then fr.Dispose() : Exit Sub
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
#End Region

#Region "Fatora Haraka"

    Private Sub BarFatoraPay_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraPay.ItemClick
        ShowFatoraFromMain(1, "فاتورة مبيعات", False, False, 0, 0, Nothing)
    End Sub

    Private Sub BarFatoraAndHajez_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraAndHajez.ItemClick
        ' Passes the same arguments as BarFatoraPay, so both buttons open the same sales invoice
        ' screen.
        ShowFatoraFromMain(1, "فاتورة مبيعات", False, False, 0, 0, Nothing)
    End Sub

    Private Sub BarWelvezoEsalHajez_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarWelvezoEsalHajez.ItemClick
        Dim fr As New FrmEsalHajez
        ' The caption is set before the duplicate check, so only an open FrmEsalHajez showing this
        ' caption counts as a match. Type 21 is applied afterwards, and only to a new form.
        fr.Text = "إيصال حجز"
        For Each frm As Form In My.Application.OpenForms
            If frm.Name = fr.Name And fr.Text = frm.Text Then
                frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                ' Bring form to front
                frm.TopMost = True
                frm.TopMost = False
                fr.Dispose()
                Exit Sub
            End If
        Next
        fr.FormType_Number = 21
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarFatoraShra_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraShra.ItemClick
        ' Invoice buttons pass only a type number and a caption. The remaining five arguments are
        ' the same constants on every button in this region.
        ShowFatoraFromMain(2, "فاتورة مشتريات", False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarFatoraReturnPay_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraReturnPay.ItemClick
        ShowFatoraFromMain(3, "فاتورة مردودات مبيعات", False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarFatoraReturnShra_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraReturnShra.ItemClick
        ShowFatoraFromMain(4, "فاتورة مردودات مشتريات", False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarFatoraTempPay_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraTempPay.ItemClick
        ' Types 5, 13, 15 and 16 take their caption from SilaDocumentTypeNames. The other
        ' invoice types pass fixed captions.
        ShowFatoraFromMain(5, SilaDocumentTypeNames.Name(5), False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarFatoraTempShra_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraTempShra.ItemClick
        ShowFatoraFromMain(13, SilaDocumentTypeNames.Name(13), False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarFatoraGarmetraPayNo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraGarmetraPayNo.ItemClick
        ' Types 17 and 18 also take their captions from SilaDocumentTypeNames, like types 5, 13,
        ' 15 and 16.
        ShowFatoraFromMain(17, SilaDocumentTypeNames.Name(17), False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarFatoraGarmetraShraNo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraGarmetraShraNo.ItemClick
        ShowFatoraFromMain(18, SilaDocumentTypeNames.Name(18), False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarFatoraStore_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraStore.ItemClick
        ShowFatoraFromMain(10, "مذكرة مخزون", False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarFatoraFirst_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraFirst.ItemClick
        ShowFatoraFromMain(6, "مخزون أول المدة", False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarGarmetraAmal_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarGarmetraAmal.ItemClick
        ' Uses the reuse-by-Name-and-Text pattern, with no type number to set.
        Dim fr As New FrmGarmetraAmal
        For Each frm As Form In My.Application.OpenForms
            If frm.Name = fr.Name And fr.Text = frm.Text Then
                frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                ' Bring form to front
                frm.TopMost = True
                frm.TopMost = False
                fr.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(fr, Me)
    End Sub

    Private Sub BarFatoraEntaj_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraEntaj.ItemClick
        ' Type 14 with a fixed caption, like the other invoice buttons outside the
        ' SilaDocumentTypeNames group.
        ShowFatoraFromMain(14, "فاتورة تصنيع", False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarTarkeba_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarTarkeba.ItemClick
        Dim fr As New FrmTarkeba
        For Each frm As Form In My.Application.OpenForms
            If frm.Name = fr.Name And fr.Text = frm.Text Then
                frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                ' Bring form to front
                frm.TopMost = True
                frm.TopMost = False
                fr.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarFatoraSarfNo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraSarf.ItemClick
        ShowFatoraFromMain(15, SilaDocumentTypeNames.Name(15), False, False, 0, 0, Nothing)
    End Sub
    Private Sub BarFatoraEstelamNo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraEstelam.ItemClick
        ShowFatoraFromMain(16, SilaDocumentTypeNames.Name(16), False, False, 0, 0, Nothing)
    End Sub

#End Region

#End Region

#Region "Tree"
    Private Sub BarTreeHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarTreeHaraka.ItemClick
        ' Has no duplicate check, so every click opens another unfiltered window.
        Dim fr As New FrmTreeHaraka
        ShowWorkspaceAwareForm(fr, Me)
    End Sub

    Private Sub BarTreeHarakaKhazena_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarTreeHarakaKhazena.ItemClick
        Dim fr As New FrmTreeHaraka
        ' The parent account is taken straight from TreeDr without conversion. The handlers below
        ' instead pass the value through OBJ.ToDec, with Nothing as its second argument.
        fr.SelectedTreeParentID = TreeDr("TreeID_Khazena")
        ShowWorkspaceAwareForm(fr, Me)
    End Sub

    Private Sub BarMojmalDakhl_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarMojmalDakhl.ItemClick
        Dim fr As New FrmMojmalDakhl
        For Each frm As Form In My.Application.OpenForms
            If frm.Name = fr.Name And fr.Text = frm.Text Then
                frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                ' Bring form to front
                frm.TopMost = True
                frm.TopMost = False
                fr.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarTreeMelsavel_Madenon_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarTreeMelsavel_Madenon.ItemClick
        Dim fr As New FrmTreeMelsavel
        fr.SelectedTreeID = OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing)
        ' The account selector is disabled, so the window stays tied to the preselected customer
        ' account.
        fr.TreeName.Enabled = False
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarTreeMelsavel_Supplier_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarTreeMelsavel_Supplier.ItemClick
        Dim fr As New FrmTreeMelsavel
        fr.SelectedTreeID = OBJ.ToDec(TreeDr("TreeID_Supplier"), Nothing)
        ' Same as the customer version, but preselects the supplier account from TreeDr.
        fr.TreeName.Enabled = False
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarTreeMelsavel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarTreeMelsavel.ItemClick
        ' Unfiltered version: no account is preselected and TreeName stays enabled.
        Dim fr As New FrmTreeMelsavel
        ShowWorkspaceAwareForm(fr, Me)
    End Sub

    Private Sub BarQaidHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarQaidHaraka.ItemClick
        Dim fr As New FrmQaidHaraka
        ' Uses the ActivateOpenTab reuse pattern.
        If ActivateOpenTab(fr.Name, fr.Text, Nothing, AddressOf fr.RefreshCurrentRecordOpen) Then fr.Dispose() : Exit Sub
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
    Private Sub BarTree_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarTree.ItemClick
        ' Opening the chart is handed to SilaAccountScreens, which receives ShowWorkspaceAwareForm
        ' to show the result.
        SilaAccountScreens.OpenChart(Me, AddressOf ShowWorkspaceAwareForm)
    End Sub

#End Region

#Region "Cost Center"

    Private Sub BarTreeCost_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarTreeCost.ItemClick
        ' The permission check runs before any form is created, so a denied click allocates
        ' nothing.
        If PermissionLicenseAllowed("BarTreeCost", True) = False Then Exit Sub


        Dim fr As New FrmTreeCost
        ' Tag is set before the duplicate check but plays no part in matching, which compares only
        ' Name and Text.
        fr.Tag = "مراكز التكلفة"

        For Each frm As Form In My.Application.OpenForms
            If frm.Name = fr.Name And fr.Text = frm.Text Then
                frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                ' Bring form to front
                frm.TopMost = True
                frm.TopMost = False
                fr.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(fr, Me)
    End Sub
#End Region

#Region "Project"

    Private Sub BarProject_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarProject.ItemClick
        ' The permission check runs first; the reuse check follows and works the same way as for
        ' cost centers.
        If PermissionLicenseAllowed("BarProject", True) = False Then Exit Sub

        Dim fr As New FrmProject
        For Each frm As Form In My.Application.OpenForms
            If frm.Name = fr.Name And fr.Text = frm.Text Then
                frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                ' Bring form to front
                frm.TopMost = True
                frm.TopMost = False
                fr.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(fr, Me)
    End Sub

    Private Sub BarProjectAllocation_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarProjectAllocation.ItemClick
        ' Same gate and reuse pattern, keyed on "BarProjectAllocation".
        If PermissionLicenseAllowed("BarProjectAllocation", True) = False Then Exit Sub

        Dim fr As New FrmProjectAllocation
        For Each frm As Form In My.Application.OpenForms
            If frm.Name = fr.Name And fr.Text = frm.Text Then
                frm.WindowState = System.Windows.Forms.FormWindowState.Normal
                ' Bring form to front
                frm.TopMost = True
                frm.TopMost = False
                fr.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(fr, Me)
    End Sub

#End Region

#End Region

End Class
