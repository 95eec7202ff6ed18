' Runs the connection wizard's port checks, adds a Windows Firewall rule, loads the instrument's
' codes and starts auto-mapping. Each handler disables its button, runs blocking work through
' Task.Run and checks IsLive() after every await before it touches controls, since the form may
' close meanwhile. Results and errors reach the user only through SetStatus. Code loads share the
' codesVersion counter, so only the newest request binds to the grid. Auto-mapping refuses to run
' while code edits are unsaved.
Partial Public Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Connection wizard"

    ''' <summary>اختبار صلاحية رقم المنفذ في نافذة الاتصال دون مغادرتها ورسالة الفحص تُكتب في شريط الحالة.</summary>
    Private Async Sub TestPortClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnTestPort.Click
        ' The button stays disabled for the whole test so tests cannot overlap; Finally re-enables
        ' it only if the form is alive and an instrument row exists.
        BtnTestPort.Enabled = False
        Try
            Dim port As Integer = PortValue()
            If port <= 0 Then Throw New ArgumentException("اكتب رقم المنفذ أولاً.")
            ' When ServiceReceives is set, every local result is prefixed with a note that this
            ' check covers only this computer, not the receiving machine.
            Dim serviceNote As String = If(ServiceReceives, _
                "هذا الفحص يخص هذا الكمبيوتر فقط؛ الاستقبال الفعلي على «" & ServiceMachineText() & "» عبر خدمات سيلا. ", "")

            ' The outbound path probes the device address on a pool thread; Item1 of the returned
            ' pair is success, and False turns the status into an error.
            If ConnectsToDevice Then
                Dim ip As String = DeviceIpEditor.Text
                SetStatus("جارٍ فحص الاتصال بالجهاز " & ip & ":" & port.ToString(System.Globalization.CultureInfo.InvariantCulture) & "…", False)
                Dim result = Await System.Threading.Tasks.Task.Run(Function() TestDeviceConnection(ip, port))
                If IsLive() Then SetStatus(serviceNote & result.Item2, Not result.Item1)
                Return
            End If

            ' Listeners this program already runs are checked first, so a port one of them serves
            ' gets the "listening" message and never reaches the free/busy probe.
            Dim listener = LabDeviceListener.Describe().FirstOrDefault(Function(item) item.Port = port)
            If listener IsNot Nothing Then
                SetStatus("سيلا يستمع الآن على المنفذ " & port.ToString(System.Globalization.CultureInfo.CurrentCulture) & " لجهاز " & listener.InstrumentName & ". جرّب الإرسال من الجهاز أو من المحاكي.", False)
                Return
            End If
            Dim available = Await System.Threading.Tasks.Task.Run(Function() LabDeviceListener.IsPortFree(port))
            If Not IsLive() Then Return
            If available Then
                SetStatus(serviceNote & "المنفذ " & port.ToString(System.Globalization.CultureInfo.CurrentCulture) & " متاح على هذا الكمبيوتر ولا أحد يستمع عليه بعد؛ احفظ الإعداد مع تفعيل الاستقبال.", False)
            Else
                SetStatus(serviceNote & "المنفذ " & port.ToString(System.Globalization.CultureInfo.CurrentCulture) & " مشغول ببرنامج آخر على هذا الكمبيوتر؛ اختر منفذًا غيره.", True)
            End If
        Catch ex As Exception
            ' The ArgumentException for a missing or non-positive port also ends up here and is
            ' shown as an error.
            If IsLive() Then SetStatus(ex.Message, True)
        Finally
            If IsLive() Then BtnTestPort.Enabled = (InstrumentRow() IsNot Nothing)
        End Try
    End Sub

    ''' <summary>إضافة استثناء جدار حماية ويندوز لرقم المنفذ المعروض، مع طلب صلاحية المسؤول (UAC).</summary>
    Private Async Sub FirewallClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnFirewall.Click
        Try
            Dim port As Integer = PortValue()
            If port <= 0 Then Throw New ArgumentException("اكتب رقم المنفذ أولاً.")
            ' Any answer other than Yes returns before a command is built or run.
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "سيُضاف استثناء وارد في جدار حماية ويندوز للمنفذ " & port.ToString(System.Globalization.CultureInfo.CurrentCulture) & " (TCP) على هذا الكمبيوتر. سيطلب ويندوز صلاحية المسؤول. متابعة؟", "جدار الحماية", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

            ' The port is formatted with InvariantCulture so the netsh arguments hold plain
            ' digits; the port also goes into the rule name, so port 5000 gives a rule whose name
            ' ends in "5000" with localport=5000.
            Dim rule = "advfirewall firewall add rule name=""Sila Lab Analyzer " & port.ToString(System.Globalization.CultureInfo.InvariantCulture) & """ dir=in action=allow protocol=TCP localport=" & port.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' Shell execute with the "runas" verb makes Windows show the elevation prompt;
            ' refusing it throws the Win32Exception caught below.
            Dim psi = New System.Diagnostics.ProcessStartInfo("netsh.exe", rule) With {
                .Verb = "runas",
                .UseShellExecute = True,
                .WindowStyle = ProcessWindowStyle.Hidden}
            BtnFirewall.Enabled = False
            Using proc = Process.Start(psi)
                ' With shell execute, Process.Start may return Nothing, which is reported as an
                ' unconfirmed result, not an error.
                If proc Is Nothing Then
                    SetStatus("لم يؤكد ويندوز إضافة الاستثناء؛ أضفه يدويًا من إعدادات جدار الحماية إن لزم.", False)
                    Return
                End If
                SetStatus("بانتظار ويندوز لإضافة استثناء المنفذ " & port.ToString(System.Globalization.CultureInfo.CurrentCulture) & "…", False)
                ' Waits at most 15000 ms off the UI thread; success needs both an exit inside that
                ' time and exit code 0, otherwise the user is told to add the rule manually.
                Dim finished As Boolean = Await System.Threading.Tasks.Task.Run(Function() proc.WaitForExit(15000))
                If IsLive() Then SetStatus(If(finished AndAlso proc.ExitCode = 0, _
                    "أُضيف استثناء جدار الحماية للمنفذ " & port.ToString(System.Globalization.CultureInfo.CurrentCulture) & ".", _
                    "لم يؤكد ويندوز إضافة الاستثناء؛ أضفه يدويًا من إعدادات جدار الحماية إن لزم."), False)
            End Using
        Catch ex As System.ComponentModel.Win32Exception
            If IsLive() Then SetStatus("أُلغي طلب صلاحية المسؤول؛ لم يتغير جدار الحماية.", True)
        Catch ex As Exception
            If IsLive() Then SetStatus(ex.Message, True)
        Finally
            ' BtnFirewall is not re-enabled here; its state after the attempt is whatever
            ' ApplyConnectionMode sets.
            If IsLive() Then ApplyConnectionMode()
        End Try
    End Sub

#End Region

#Region "Codes: load and bind"

    ''' <summary>تحميل أكواد الجهاز الفعلية وقوالبها في الخلفية ثم ربطها؛ يطلب كل تحميل رقمًا (codesVersion) فلا يربط الردّ المتأخر إلا آخر طلب.</summary>
    ''' <param name="keepPosition">الحفاظ على الصف والعمود المحددين بعد إعادة الربط (إعادة تحميل يدوية/تلقائية).</param>
    ''' <param name="automatic">تحميل تلقائي عند وصول رسالة جديدة من الجهاز: لا يخرّب تعديلات الأكواد غير المحفوظة.</param>
    Private Async Function LoadCodesAsync(ByVal keepPosition As Boolean, Optional ByVal automatic As Boolean = False) As System.Threading.Tasks.Task
        ' Each call takes a new id; if loads 5 and 6 overlap, load 5 finds codesVersion = 6 after
        ' its await and discards its result.
        Dim requestId As Integer = Threading.Interlocked.Increment(codesVersion)
        codesStale = False
        ' The background read uses these snapshots, so field changes during the await cannot mix
        ' values from two instruments or clinics.
        Dim instrumentIDSnapshot As Long = InstrumentID
        Dim clinicSnapshot As Long = ClinicID
        CodeView.HideLoadingPanel()
        ' With no instrument, no clinic or no connection string, the grid is bound empty and no
        ' query runs.
        If instrumentIDSnapshot <= 0 OrElse clinicSnapshot <= 0 OrElse String.IsNullOrEmpty(ConnectionString) Then
            BindCodes(Nothing, 0, 0)
            Return
        End If
        Dim connectionStringSnapshot As String = ConnectionString
        Dim currentUserSnapshot As String = CurrentUser
        Dim familySnapshot As String = family
        ' Zero means there is no focused item or top row to restore.
        Dim keepItemID As Long = If(keepPosition, FocusedId(CodeView), 0)
        Dim keepTopRow As Integer = If(keepPosition, CodeView.TopRowIndex, 0)
        ShowLoading(CodeView, CodeGrid)
        Try
            Dim result = Await System.Threading.Tasks.Task.Run(
                Function() ReadCodeData(connectionStringSnapshot, currentUserSnapshot, clinicSnapshot, instrumentIDSnapshot, familySnapshot))
            If Not IsLive() OrElse requestId <> codesVersion Then Return
            CodeView.HideLoadingPanel()

            ' An automatic reload never overwrites pending edits; it marks the codes stale and
            ' asks the user to save and refresh.
            If automatic AndAlso HasPendingCodeEdits() Then
                codesStale = True
                SetStatus("وصلت رسالة جديدة من الجهاز؛ احفظ تعديلات الأكواد ثم «تحديث» (F5) لعرض الأكواد الجديدة.", False)
                Return
            End If

            If InitialItemID > 0 AndAlso Not initialItemResolved Then
                ' The flag is set before the await so a concurrent load skips this step; it is
                ' reset if this load is superseded, letting the next load try again.
                initialItemResolved = True
                Dim templateIds As List(Of Long) = Nothing
                Try
                    templateIds = Await System.Threading.Tasks.Task.Run(
                        Function() FetchTemplateIds(connectionStringSnapshot, instrumentIDSnapshot, clinicSnapshot))
                Catch
                    templateIds = Nothing
                End Try
                If Not IsLive() OrElse requestId <> codesVersion Then
                    initialItemResolved = False
                    Return
                End If
                initialItemFieldIds = FieldIdsOfTemplates(result.Choices, templateIds)
            End If
            BindCodes(result, keepItemID, keepTopRow)
        Catch ex As Exception
            ' Failures from superseded loads are dropped without any message.
            If IsLive() AndAlso requestId = codesVersion Then
                CodeView.HideLoadingPanel()
                codesStale = True
                SetStatus("تعذر تحميل أكواد الجهاز: " & ex.Message, True)
            End If
        End Try
    End Function

#End Region

#Region "Auto-Mapping"

    ''' <summary>ربط أكواد الجهاز تلقائيًا بحسب عائلة الجهاز (كيمياء أو دم).</summary>
    Private Async Sub AutoMapClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAutoMap.Click
        ' A trigger that arrives while a mapping is already running does nothing.
        If Not BtnAutoMap.Enabled Then Return
        BtnAutoMap.Enabled = False
        Try
            If InstrumentID <= 0 Then Throw New ArgumentException("اختر الجهاز أولاً.")
            ' Mapping over unsaved edits is refused so they are neither lost nor mixed with mapped
            ' codes.
            If HasUnsavedCodes() Then Throw New InvalidOperationException("احفظ تعديلات الأكواد أو «تحديث» (F5) قبل الربط التلقائي.")
            SetCodesBusy(True)
            ' IsNamedFamily(family) chooses the chemistry mapping; every other family goes to the
            ' hematology mapping.
            If IsNamedFamily(family) Then
                Await ChemistryAutoMapAsync()
            Else
                Await HematologyAutoMapAsync()
            End If
        Catch ex As Exception
            If IsLive() Then SetStatus("تعذر الربط التلقائي: " & ex.Message, True)
        Finally
            If IsLive() Then
                SetCodesBusy(False)
                ' The button goes back to canConfigure, not to True, so users without configure
                ' rights stay locked out.
                BtnAutoMap.Enabled = canConfigure
            End If
        End Try
    End Sub

#End Region

End Class
