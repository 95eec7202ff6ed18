''' <summary>
''' A barcode price check: pressing Enter in the barcode box looks up the item, fills the form from
''' its row and shows one other unit's price, and ClearTimer later resets the display. Timer1 and
''' Timer2 animate LabelInfo as a looping typewriter using the text and length saved at load. Timer1
''' reveals one more character per tick, then hands off to Timer2, which restarts Timer1.
''' </summary>
Public Class FrmBarcodeReader
    Dim len, counter As Integer
    Dim txt As String
    Private Sub Frm_BarcodeReader_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.TopMost = True
        counter = 0
        ' The label text is saved before it is blanked so Timer1 can replay it; text "ABC" gives
        ' len 3.
        len = LabelInfo.Text.Length
        txt = LabelInfo.Text
        LabelInfo.Text = ""
        Timer1.Start()

        ' Calling the tick handler directly sets the price to "0.000" and focuses the barcode box.
        Me.ClearTimer_Tick(Nothing, Nothing)

        ' Any failure while loading the image is swallowed, leaving the picture empty.
        Try
            If Not ProgDr("BarcodeReaderImagePath").ToString.Trim = "" Then
                PictureEdit1.Image = Image.FromFile(Application.StartupPath & "\rsc\" & ProgDr("BarcodeReaderImagePath"))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub itm_barcode_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemBarcode.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Single quotes are doubled so the text stays inside the N'...' literal; an empty
            ' ItemID means no match.
            Dim ItemID As String = OBJ.GetValue("SELECT ItemID FROM TblBarcode WHERE ItemBarcode=N'" & Me.ItemBarcode.Text.Replace("'", "''") & "'", "ItemID")
            If ItemID = "" Then
                OBJ.ClearControls(Me, "CLEAR")
                ItemSar.ForeColor = Color.LightCoral
                ItemSar.Text = " غيـر موجـود!!"
                ItemBarcode.Select()
                ClearTimer.Enabled = True
                Return
            End If

            ' Stops a clear still pending from the previous scan so it cannot wipe this result
            ' early.
            ClearTimer.Enabled = False
            ItemSar.ForeColor = Color.Black

            ' The price is multiplied by the currency rate and rounded to 3 places; 2.5 × 1.2
            ' gives 3.000.
            Dim str As String = "SELECT TOP(1) CONVERT(decimal(18,3), ROUND(a.ItemSar * d.CurrSarf, 3)) AS ItemSar, * FROM TblItem a  LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID WHERE ItemID=" & ItemID & " AND a.Del<>1"
            OBJ.GetDataRowByQuery(str, Me)

            ItemBarcode.Select()
            ItemBarcode.Text = ""

            Dim str2 As String = "SELECT (SELECT UnitName FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1) AS UnitDefultName, UnitName, UnitKmia, CONVERT(decimal(18,3), ROUND(a.UnitSar * d.CurrSarf, 3)) AS UnitSar FROM TblUnity a JOIN TblItem b ON a.ItemID=b.ItemID  LEFT JOIN TblCurrency d ON b.ItemCurrID = d.CurrID WHERE a.ItemID=" & ItemID & " AND UnitDefult<>1"
            Dim dt As DataTable = OBJ.GetDataTable(str2)
            ' Only the first non-default unit row is shown, and only when its converted price is
            ' nonzero.
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 AndAlso OBJ.ToDec(dt.Rows(0)("UnitSar"), Nothing) <> 0 Then
                Dim SarStr = "سـعر الـ [ " & dt.Rows(0)("UnitName") & " - " & OBJ.ToDec(dt.Rows(0)("Unitkmia"), "n0") & " " & dt.Rows(0)("UnitDefultName") & " ]: " & dt.Rows(0)("UnitSar") & " ديـنار"
                UnitSar.Text = SarStr
            End If
            ClearTimer.Enabled = True
        End If
    End Sub

    Private Sub ClearTimer_Tick(sender As Object, e As EventArgs) Handles ClearTimer.Tick
        OBJ.ClearControls(Me, "CLEAR")
        ItemSar.ForeColor = Color.Black
        ItemSar.Text = "0.000"
        ItemBarcode.Select()
        ClearTimer.Enabled = False
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        counter += 1
        ' With len 3, ticks 1 to 3 show "A", "AB", "ABC" and hand off to Timer2; the next tick
        ' blanks the label.
        If counter > len Then
            counter = 0
            LabelInfo.Text = ""
        Else
            LabelInfo.Text = txt.Substring(0, counter)
            If counter = len Then
                Timer1.Enabled = False
                Timer2.Start()
            End If
        End If
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        If Not Timer1.Enabled Then
            Timer1.Enabled = True
            Timer2.Enabled = False
        End If
    End Sub

    Private Sub ItemBarcode_Leave(sender As Object, e As EventArgs) Handles ItemBarcode.Leave
        ' Leaving the box clears it and takes focus back, so the next scan lands here.
        ItemBarcode.Text = ""
        ItemBarcode.Select()
    End Sub
End Class
