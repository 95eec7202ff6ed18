' Handles two actions on the lab device form, saving a selected instrument's connection and adding
' a new instrument, and keeps small per-user integer settings in a JSON file. Each handler reads
' every input control on the UI thread first, runs database writes through a background write
' helper, then reloads the instrument list and reports the outcome with SetStatus. After each
' await, IsLive is checked before the form is touched again. Each handler disables its button
' while working and restores it from canConfigure in Finally. DeviceCenterLayout guards its
' load-modify-save sequence with one shared lock.
Imports System.IO
Imports System.Text
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json

Partial Public Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Plain holder with no behaviour; its tables stay Nothing and Suggested stays 0 until a caller
    ''' fills them.
    ''' </summary>
    Private NotInheritable Class CodeData
        Public Templates As DataTable
        Public Suggested As Long
        Public Choices As DataTable
        Public Codes As DataTable
    End Class

    ''' <summary>
    ''' Keeps small integer values by key in a JSON file under the per-user local application-data
    ''' folder; a missing file or any read error simply means "no value".
    ''' </summary>
    Private NotInheritable Class DeviceCenterLayout

        ''' <summary>
        ''' Shared by Read and Write, so a write's load, change and rewrite cannot interleave with
        ''' another call in this process; other processes writing the same file are not covered.
        ''' </summary>
        Private Shared ReadOnly SyncRoot As New Object

        ''' <summary>
        ''' Private constructor: the type is used only through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        Private Shared ReadOnly Property StorePath As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                    "TelvaBex", "lab-device-center.json")
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 for a blank key, an absent key, a missing file or an unreadable file, so 0
        ''' always means "no value". This matches Write, which refuses values of 0 or less.
        ''' </summary>
        Friend Shared Function Read(key As String) As Integer

            If String.IsNullOrWhiteSpace(key) Then Return 0
            SyncLock SyncRoot
                Dim value As Integer
                Return If(Load().TryGetValue(key, value), value, 0)
            End SyncLock

        End Function

        ''' <summary>
        ''' Rewrites the whole file on each call and keeps the other keys. Non-positive values are
        ''' ignored, so a stored value cannot be cleared here. Any I/O or serialization error is
        ''' swallowed, so a failed write leaves the file as it was.
        ''' </summary>
        Friend Shared Sub Write(key As String, value As Integer)

            If String.IsNullOrWhiteSpace(key) OrElse value <= 0 Then Return
            SyncLock SyncRoot
                Try
                    Dim store = Load()
                    store(key) = value
                    ' Creates the folder on the first write; the call does nothing if the folder
                    ' already exists.
                    Directory.CreateDirectory(Path.GetDirectoryName(StorePath))
                    File.WriteAllText(StorePath, JsonConvert.SerializeObject(store, Formatting.None), Encoding.UTF8)
                Catch
                End Try
            End SyncLock

        End Sub

        ''' <summary>
        ''' Returns a fresh dictionary on every call. A JSON "null" deserializes to Nothing and
        ''' becomes an empty dictionary, as does corrupt content.
        ''' </summary>
        Private Shared Function Load() As Dictionary(Of String, Integer)

            Try
                If Not File.Exists(StorePath) Then Return New Dictionary(Of String, Integer)(StringComparer.Ordinal)
                Return If(JsonConvert.DeserializeObject(Of Dictionary(Of String, Integer))(File.ReadAllText(StorePath, Encoding.UTF8)),
                          New Dictionary(Of String, Integer)(StringComparer.Ordinal))
            Catch
                Return New Dictionary(Of String, Integer)(StringComparer.Ordinal)
            End Try

        End Function

    End Class

    ''' <summary>
    ''' Requires a selected instrument. Saves the connection and the device family, asks the
    ''' listener to reapply connections, then reloads the list.
    ''' </summary>
    Private Async Sub SaveConnectionClicked(sender As Object, e As EventArgs) Handles BtnSaveConnection.Click

        If InstrumentID <= 0 Then
            SetStatus("اختر الجهاز أولاً.", isError:=True)
            Exit Sub
        End If

        ' Captured into locals because the background lambdas below must not read form properties
        ' or controls.
        Dim connString = Me.ConnectionString
        Dim userName = Me.CurrentUser
        Dim selectedInstrumentId = Me.InstrumentID
        Dim port = PortValue()

        ' When the program connects to the device itself, the client variant of the protocol is registered.
        Dim registeredProtocol = If(ConnectsToDevice, "HL7-MLLP-CLIENT", "HL7-MLLP")

        Dim deviceName = CType(HostEditor, TextEdit).Text
        Dim listen = ListeningCheck.Checked
        Dim deviceIp = DeviceIpEditor.Text
        Dim charsetId = CType(CharsetSelector, TextEdit).Text
        ' Clamps the selector index into the array bounds: with no selection (-1) the first family
        ' is used, and with 3 choices an index of 5 becomes 2.
        Dim familyKey = FamilyChoices(Math.Max(0, Math.Min(FamilyChoices.Length - 1, FamilySelector.SelectedIndex)))

        BtnSaveConnection.Enabled = False
        Try
            SetStatus("جارٍ حفظ الاتصال…", isError:=False)
            ' Both writes run in one lambda, in order. If SaveConnection throws, the family is not
            ' saved and the Catch shows the error.
            Await RunWriteAsync(Sub()
                                    LabDeviceConfigurationService.SaveConnection(connString, userName, selectedInstrumentId, registeredProtocol, port, deviceName, listen, deviceIp, charsetId)
                                    LabDeviceConfigurationService.SaveDeviceFamily(connString, userName, selectedInstrumentId, familyKey)
                                End Sub)

            ' Apply the saved connections off the UI thread, then reload the list.
            Await Task.Run(Sub() LabDeviceListener.Refresh())
            ' The form may have closed during the await; stop without touching controls.
            If Not IsLive() Then Exit Sub

            Dim refreshed = Await LoadInstrumentsAsync()
            If Not IsLive() Then Exit Sub

            ' The status text depends on whether the list reloaded and on ServiceReceives; without
            ' a reload the user is told to refresh by hand.
            If refreshed AndAlso ServiceReceives Then
                SetStatus("حُفظ إعداد الاتصال. تلتقط خدمات سيلا على الجهاز الرئيسي التغيير خلال دقيقة (أول جهاز: خلال دقائق).", isError:=False)
            ElseIf refreshed Then
                SetStatus("حُفظ إعداد الاتصال. " & LabDeviceListener.LastState, isError:=False)
            Else
                SetStatus("حُفظ إعداد الاتصال، لكن تعذر تحديث قائمة الأجهزة؛ اضغط «تحديث». " & LabDeviceListener.LastState, isError:=True)
            End If
        Catch ex As Exception
            If IsLive() Then SetStatus("تعذر حفظ الاتصال: " & ex.Message, isError:=True)
        Finally
            If IsLive() Then BtnSaveConnection.Enabled = canConfigure
        End Try

    End Sub

    ''' <summary>
    ''' Validates the input, creates the instrument, selects it on the connection page, then
    ''' pre-fills the connection fields by the detected family.
    ''' </summary>
    Private Async Sub AddInstrumentClicked(sender As Object, e As EventArgs) Handles BtnAddInstrument.Click

        BtnAddInstrument.Enabled = False
        Try
            ' Validation failures are thrown so the shared Catch shows them as status and Finally
            ' re-enables the button.
            If ClinicID <= 0 Then Throw New ArgumentException("اختر قسم المختبر أولاً.")
            If String.IsNullOrWhiteSpace(NewDeviceName.Text) Then Throw New ArgumentException("اكتب اسم الجهاز.")

            Dim connString = Me.ConnectionString
            Dim userName = Me.CurrentUser
            Dim selectedClinicId = Me.ClinicID
            ' Read the values here: the input fields live on the UI thread.
            Dim deviceName = NewDeviceName.Text.Trim()
            Dim manufacturer = NewDeviceModel.Text.Trim()
            Dim serialNumber = NewDeviceSerial.Text.Trim()

            ' Decided from the manufacturer and name joined by a space.
            Dim isServer = IsServerAnalyzer(manufacturer & " " & deviceName)
            Dim familyKey = LabAnalyzerFamily.Detect(manufacturer, deviceName)
            Dim isBarcodeOnly = LabAnalyzerFamily.UsesBarcodeOnly(familyKey)

            ' Collect the ports already in use before the new device is saved.
            Dim takenPorts = Await Task.Run(Function() LabDeviceConfigurationService.ReadUsedListenPorts(connString, userName, Environment.MachineName))

            ' Save the new device as a template.
            Dim createdId = Await RunWriteResultAsync(Function()
                                                          ' The new ID is assigned to InstrumentID below,
                                                          ' before the list reloads, so the reload can show
                                                          ' it.
                                                          Return LabManualConfigurationService.AddInstrument(connString, userName, selectedClinicId,
                                                                                                        deviceName, manufacturer, serialNumber)
                                                      End Function)
            If Not IsLive() Then Exit Sub

            NewDeviceName.Text = String.Empty
            NewDeviceModel.Text = String.Empty
            NewDeviceSerial.Text = String.Empty
            ' Clears and hides the entry fields only after a successful create; on failure the
            ' typed values stay for a retry.
            NewDeviceGroup.Visible = False

            ' Select the new device and show its connection page.
            InstrumentID = createdId
            Tabs.SelectedTabPage = ConnectionPage

            Dim refreshed = Await LoadInstrumentsAsync()
            If Not IsLive() Then Exit Sub

            If Not refreshed Then
                SetStatus("أُضيف الجهاز، لكن تعذر تحديث قائمة الأجهزة؛ اضغط «تحديث» ثم اضبط اتصاله.", isError:=True)
            ElseIf isServer Then
                ' Index 1 is the choice in which the program connects to the device, matching the
                ' status text.
                ProtocolSelector.SelectedIndex = 1
                ListeningCheck.Checked = True
                SetStatus("أُضيف الجهاز وضُبط على «سيلا يتصل بالجهاز» ومنفذ 5100. اكتب عنوان الجهاز كما في شاشته ثم «حفظ الاتصال».", isError:=False)
                DeviceIpEditor.Focus()
            ElseIf isBarcodeOnly Then
                ProtocolSelector.SelectedIndex = 0
                ' Suggests a port only when none is set. The taken ports were read before the new
                ' device existed.
                If PortValue() <= 0 Then PortEditor.EditValue = SuggestListenPort(takenPorts)
                ' Fills the receiving host with this machine's name only if it is empty, so a
                ' typed value is kept.
                If String.IsNullOrWhiteSpace(CType(HostEditor, TextEdit).Text) Then _
                    CType(HostEditor, TextEdit).Text = LabDeviceListener.MachineName
                ListeningCheck.Checked = True
                SetStatus("أُضيف جهاز " & LabAnalyzerFamily.Title(familyKey) & " على «الجهاز يتصل بسيلا» والمنفذ " & PortValue().ToString(Globalization.CultureInfo.CurrentCulture) & ". احفظ الاتصال، واكتب في الجهاز عنوان الجهاز الرئيسي (أو كمبيوتر الاستقبال إن لم تعمل خدمات سيلا) والمنفذ نفسه، ثم «جدار الحماية» على ذلك الكمبيوتر.", isError:=False)
                BtnSaveConnection.Focus()
            Else
                SetStatus("أُضيف الجهاز. اختر طريقة الاتصال، ثم المنفذ وكمبيوتر الاستقبال، ثم «حفظ الاتصال».", isError:=False)
                PortEditor.Focus()
            End If
        Catch ex As Exception
            If IsLive() Then SetStatus("تعذر إضافة الجهاز: " & ex.Message, isError:=True)
        Finally
            ' Re-enabled from canConfigure, not simply True, so users without configure rights
            ' stay blocked.
            If IsLive() Then BtnAddInstrument.Enabled = canConfigure
        End Try

    End Sub

End Class
