' Manages the exchange-rate and amount fields of a two-sided currency form, whose _da and _ma
' controls are chosen by FormType_Number (20 picks _da, 19 picks _ma, any other value picks
' neither). ApplyCurrencyRatePrefill fills a rate box and UpdateForeignRateField then locks it for
' the system currency and refreshes its label, while SelectAmountAfterCurrencyPick moves focus to
' the rate when it is still empty. The Follow methods copy an amount from one side to the other
' and divide it by the target side's rate. The remaining state is held in plain pass-through
' properties.
Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private _TempFatoraType As Long
    Private _TempItemID As Object

    Private _IsEsalSaved As Object

    Private _TempCurrID As Long
    Private _TempCurrName As String
    Private _TempCurrSarf As Decimal
    Private _SelectedGarmetraAmalID As Long
    Private _TempGarmetraAmalDocumentType As Long

    Private Function ForeignCurrSarfEdit() As DevExpress.XtraEditors.TextEdit
        ' Callers must handle Nothing, which is returned when the form type is neither 20 nor 19.
        If FormType_Number = 20 Then Return CurrSarf_da
        If FormType_Number = 19 Then Return CurrSarf_ma
        Return Nothing
    End Function

    Private Function ForeignCurrSarfLabel() As DevExpress.XtraEditors.LabelControl
        If FormType_Number = 20 Then Return LblCurrSarf_da
        If FormType_Number = 19 Then Return LblCurrSarf_ma
        Return Nothing
    End Function

    Private Function ApplyCurrencyRatePrefill(currId As Object, sarfEdit As DevExpress.XtraEditors.TextEdit) As String
        ' The system currency always gets a rate of 1, so no database lookup is made for it.
        If TelvaBexModule.IsSystemCurrency(currId) Then
            sarfEdit.Text = OBJ.ToDec(1, "n4")
            Return sarfEdit.Text
        End If

        ' The currency id goes into the SQL text after numeric conversion through OBJ.ToDec.
        Dim dbCurrSarf = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(currId), "CurrSarf"))
        Dim currSarf = OBJ.ToDec(TelvaBexModule.CurrencyRateOrOne(currId, dbCurrSarf))
        ' A zero or negative rate leaves the box blank so that the hint label prompts the user for
        ' a rate.
        If currSarf <= 0 Then
            sarfEdit.Text = ""
        Else
            sarfEdit.Text = OBJ.ToDec(currSarf, "n4")
        End If
        ' Returns the text actually written, which is "" when no usable rate was found.
        Return sarfEdit.Text
    End Function

    Private Sub SyncCurrNameRateText(nameEdit As DevExpress.XtraEditors.ComboBoxEdit, sarfEdit As DevExpress.XtraEditors.TextEdit)
        ' Replaces everything after the last " - " with the current rate, so "USD - 3.5000" with a
        ' rate of 3.75 becomes "USD - 3.7500". Text without the separator gets the rate appended
        ' instead.
        If nameEdit.Text.Contains(" - ") Then
            nameEdit.Text = nameEdit.Text.Substring(0, nameEdit.Text.LastIndexOf(" - ")).Trim() & " - " & OBJ.ToDec(sarfEdit.Text, "n4")
        Else
            nameEdit.Text = nameEdit.Text & " - " & OBJ.ToDec(sarfEdit.Text, "n4")
        End If
    End Sub

    Private Sub UpdateForeignRateField()
        Dim sarfEdit = ForeignCurrSarfEdit()
        Dim rateLbl = ForeignCurrSarfLabel()
        ' Both controls are needed, so form types other than 19 and 20 do nothing here.
        If sarfEdit Is Nothing OrElse rateLbl Is Nothing Then Exit Sub

        Dim currIdEdit = If(FormType_Number = 20, CurrID_da, CurrID_ma)
        ' The system currency's rate is fixed at 1, so its box is locked.
        sarfEdit.Properties.ReadOnly = TelvaBexModule.IsSystemCurrency(currIdEdit.Text)
        UpdateForeignRateHint()
    End Sub

    Private Sub UpdateForeignRateHint()
        Dim sarfEdit = ForeignCurrSarfEdit()
        Dim rateLbl = ForeignCurrSarfLabel()
        If sarfEdit Is Nothing OrElse rateLbl Is Nothing Then Exit Sub

        ' The prompt appears only for a zero rate on a visible box. Otherwise the plain caption is
        ' restored.
        If OBJ.ToDec(sarfEdit.Text) = 0 AndAlso sarfEdit.Visible Then
            rateLbl.Text = "اكتب سعر الصرف"
        Else
            rateLbl.Text = "سعر الصرف :"
        End If
    End Sub

    Private Sub SelectAmountAfterCurrencyPick(amountEdit As DevExpress.XtraEditors.TextEdit, sarfEdit As DevExpress.XtraEditors.TextEdit)
        ' Refreshes the read-only state and label first so that the focus decision below sees the
        ' current rate.
        UpdateForeignRateField()
        ' Focus goes to the rate when it is missing, and otherwise to the amount, with its text
        ' selected for overtyping.
        If OBJ.ToDec(sarfEdit.Text) = 0 AndAlso sarfEdit.Visible Then
            sarfEdit.Select()
            sarfEdit.SelectAll()
        Else
            amountEdit.Select()
            amountEdit.SelectAll()
        End If
    End Sub

    Private Sub FollowSaleCashFromCounter()
        EsalAlQema_ma.Text = EsalAlQema_da.Text
        If OBJ.ToDec(CurrSarf_ma.Text) <> 0 Then
            ' The currency amount is the local amount divided by the _ma rate, e.g. 100 / 4 =
            ' "25.000". A zero rate yields "0.000" rather than dividing by zero.
            CurrEsalAlQema_ma.Text = OBJ.ToDec(OBJ.ToDec(EsalAlQema_da.Text) / OBJ.ToDec(CurrSarf_ma.Text), "n3")
        Else
            CurrEsalAlQema_ma.Text = "0.000"
        End If
    End Sub

    Private Sub FollowPurchaseCashFromCounter()
        EsalAlQema_da.Text = EsalAlQema_ma.Text
        If OBJ.ToDec(CurrSarf_da.Text) <> 0 Then
            ' Mirrors the sale case in the other direction, dividing by the _da rate.
            CurrEsalAlQema_da.Text = OBJ.ToDec(OBJ.ToDec(EsalAlQema_ma.Text) / OBJ.ToDec(CurrSarf_da.Text), "n3")
        Else
            CurrEsalAlQema_da.Text = "0.000"
        End If
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Each property below only reads or writes its backing field, with no validation or side
    ''' effects.
    ''' </summary>
    Public Property TempFatoraType As Long
        Get
            Return _TempFatoraType
        End Get
        Set(value As Long)
            _TempFatoraType = value
        End Set
    End Property

    Public Property TempItemID As Object
        Get
            Return _TempItemID
        End Get
        Set(value As Object)
            _TempItemID = value
        End Set
    End Property

    Public Property IsEsalSaved As Object
        Get
            Return _IsEsalSaved
        End Get
        Set(value As Object)
            _IsEsalSaved = value
        End Set
    End Property

    Public Property TempCurrID As Long
        Get
            Return _TempCurrID
        End Get
        Set(value As Long)
            _TempCurrID = value
        End Set
    End Property

    Public Property TempCurrName As String
        Get
            Return _TempCurrName
        End Get
        Set(value As String)
            _TempCurrName = value
        End Set
    End Property

    Public Property TempCurrSarf As Decimal
        Get
            Return _TempCurrSarf
        End Get
        Set(value As Decimal)
            _TempCurrSarf = value
        End Set
    End Property

    Public Property SelectedGarmetraAmalID As Long
        Get
            Return _SelectedGarmetraAmalID
        End Get
        Set(value As Long)
            _SelectedGarmetraAmalID = value
        End Set
    End Property

    Public Property TempGarmetraAmalDocumentType As Long
        Get
            Return _TempGarmetraAmalDocumentType
        End Get
        Set(value As Long)
            _TempGarmetraAmalDocumentType = value
        End Set
    End Property
#End Region

End Class
