' Shows a read-only preview of a WhatsApp batch send. BindPreview copies a preview model's
' message, attachment identity, status counters, send options and sample recipients into read-only
' editors and a grid. It also stores the model's command id, which callers read through CommandId.
' Shared Configure helpers give labels, counter editors and command buttons a common layout and
' read-only style. Event handlers prefix phone numbers in the grid with a direction mark and close
' the form on Escape.
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Base

Friend Class FrmWhatsAppBatchPreview
    ''' <summary>
    ''' Holds the command id of the last bound model, and stays Guid.Empty until BindPreview runs.
    ''' </summary>
    Private _commandId As Guid

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Binding happens during construction, so a null model throws ArgumentNullException before the
    ''' form can be shown.
    ''' </summary>
    Friend Sub New(ByVal model As VelratoWhatsAppBatchPreviewModel)
        Me.New()
        BindPreview(model)
    End Sub

    ''' <summary>
    ''' Makes a caption label right-aligned and vertically centred, fills its cell and keeps it out
    ''' of the tab order.
    ''' </summary>
    Private Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(4)
        label.Name = name
        label.TabIndex = 0
        label.TabStop = False
        label.Text = text
    End Sub

    ''' <summary>
    ''' The editor margin is set after ConfigureReadOnlyEditor runs, so its 8-pixel side padding
    ''' replaces the 4-pixel default that helper applies.
    ''' </summary>
    Private Shared Sub ConfigureCounter(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal editor As DevExpress.XtraEditors.TextEdit,
                                        ByVal labelName As String, ByVal caption As String, ByVal editorName As String)
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(4, 2, 4, 0)
        label.Name = labelName
        label.TabIndex = 0
        label.TabStop = False
        label.Text = caption
        ConfigureReadOnlyEditor(editor, editorName, 0, DevExpress.Utils.HorzAlignment.Center)
        editor.Margin = New System.Windows.Forms.Padding(8, 0, 8, 4)
    End Sub

    ''' <summary>
    ''' Anchoring left and right stretches the editor across its cell, and ReadOnly plus TabStop
    ''' False keeps shown values from being edited or reached with Tab.
    ''' </summary>
    Private Shared Sub ConfigureReadOnlyEditor(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal name As String, ByVal tabIndex As Integer, ByVal alignment As DevExpress.Utils.HorzAlignment)
        editor.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        editor.Margin = New System.Windows.Forms.Padding(4)
        editor.Name = name
        editor.Properties.Appearance.Options.UseTextOptions = True
        editor.Properties.Appearance.TextOptions.HAlignment = alignment
        editor.Properties.ReadOnly = True
        editor.TabIndex = tabIndex
        editor.TabStop = False
        editor.TabStop = False
    End Sub

    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton,
                                        ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal resourceName As String,
                                        ByVal toolTip As String, ByVal tabIndex As Integer)
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        button.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        ' The SVG is read from the resource manager under resourceName, and the cast fails if that
        ' resource is not an SvgImage.
        button.ImageOptions.SvgImage = CType(resources.GetObject(resourceName), DevExpress.Utils.Svg.SvgImage)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.MinimumSize = New System.Drawing.Size(108, 41)
        ' The control name is the part of resourceName before its first dot, so
        ' "BtnSend.ImageOptions.SvgImage" gives "BtnSend"; a name without a dot makes IndexOf
        ' return -1 and Substring throw.
        button.Name = resourceName.Substring(0, resourceName.IndexOf("."c))
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Size = New System.Drawing.Size(118, 41)
        button.TabIndex = tabIndex
        ' The same string serves as both the caption and the tooltip.
        button.Text = toolTip
        button.ToolTip = toolTip
    End Sub

    Friend ReadOnly Property CommandId() As Guid
        Get
            Return _commandId
        End Get
    End Property

    Friend Sub BindPreview(ByVal model As VelratoWhatsAppBatchPreviewModel)
        If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
        ' This is stored before any editor is filled, so CommandId already reflects this model if
        ' a later step throws.
        _commandId = model.CommandId

        MemoMessage.Text = model.MessageText
        TxtAttachmentIdentity.Text = model.AttachmentIdentity

        Dim counters = model.Counters
        TxtTotalCount.Text = counters.TotalCount.ToString()
        TxtWaitingCount.Text = counters.WaitingCount.ToString()
        TxtInProgressCount.Text = counters.InProgressCount.ToString()
        TxtProviderAcceptedCount.Text = counters.ProviderAcceptedCount.ToString()
        TxtNotCompletedCount.Text = counters.NotCompletedCount.ToString()

        Dim options = model.Options
        ' When options are missing, every option editor shows a dash instead of keeping values
        ' from an earlier binding.
        If options Is Nothing Then
            ClearOptions()
        Else
            TxtValidateNumbers.Text = BooleanText(options.ValidateNumbers)
            TxtRetryDefiniteFailures.Text = BooleanText(options.RetryDefiniteFailures)
            TxtDelayMin.Text = options.DelayMinSeconds.ToString()
            TxtDelayMax.Text = options.DelayMaxSeconds.ToString()
            ' Pause settings are nullable, so an unset PauseEveryCount shows "—" while a value of
            ' 20 shows "20".
            TxtPauseEvery.Text = NullableText(options.PauseEveryCount)
            TxtPauseMin.Text = NullableText(options.PauseMinSeconds)
            TxtPauseMax.Text = NullableText(options.PauseMaxSeconds)
        End If

        ' Copying into a new list turns a null sample into an empty grid rather than a null data
        ' source, and the BindingList does not wrap the model's own collection.
        Dim recipients As New List(Of VelratoWhatsAppBatchPreviewRecipient)()
        If model.SelectedSample IsNot Nothing Then
            recipients.AddRange(model.SelectedSample)
        End If
        RecipientsGrid.DataSource = New BindingList(Of VelratoWhatsAppBatchPreviewRecipient)(recipients)
    End Sub

    Private Sub ClearOptions()
        For Each editor In {TxtValidateNumbers, TxtRetryDefiniteFailures, TxtDelayMin, TxtDelayMax,
                            TxtPauseEvery, TxtPauseMin, TxtPauseMax}
            editor.Text = "—"
        Next
    End Sub

    ''' <summary>
    ''' Maps true and false to the Arabic words for yes and no.
    ''' </summary>
    Private Shared Function BooleanText(ByVal value As Boolean) As String
        Return If(value, "نعم", "لا")
    End Function

    Private Shared Function NullableText(ByVal value As Integer?) As String
        Return If(value.HasValue, value.Value.ToString(), "—")
    End Function

    Private Sub RecipientsView_CustomColumnDisplayText(ByVal sender As Object, ByVal e As CustomColumnDisplayTextEventArgs) Handles RecipientsView.CustomColumnDisplayText
        ' The ordinal comparison matches only a column whose field name is exactly "E164".
        If e.Column IsNot Nothing AndAlso String.Equals(e.Column.FieldName, "E164", StringComparison.Ordinal) Then
            Dim phoneText = Convert.ToString(e.Value)
            If Not String.IsNullOrEmpty(phoneText) Then
                ' Prefixing U+200E, the left-to-right mark, keeps a leading plus sign before the
                ' digits when the number sits in right-to-left text; null or empty values keep the
                ' grid's default text.
                e.DisplayText = ChrW(&H200E) & phoneText
            End If
        End If
    End Sub

    Private Sub FrmWhatsAppBatchPreview_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Only a bare Escape counts, so Shift or Ctrl with Escape passes through, and
        ' VelratoEscClose.ShouldClose can still stop the form from closing.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso
                VelratoEscClose.ShouldClose(Me) Then
            ' Setting Cancel before Close lets the caller tell an Escape dismissal apart from
            ' other dialog results.
            e.Handled = True
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub
End Class
