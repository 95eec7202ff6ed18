Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI

''' <summary>
''' The pieces of the plain reports built in code (patient card, admissions list, service
''' receipt, company claim and grouped journal movement): bound labels, one-row tables, bands and
''' hidden parameters, all right to left.
''' </summary>
Friend Module SilaPlainReportLayout

    ''' <summary>A label at (x, y) showing the expression, or the fixed caption when the expression is Nothing.</summary>
    Friend Function PlainLabel(name As String, expression As String, x As Single, y As Single, width As Single, Optional caption As String = "") As XRLabel
        Dim label As New XRLabel With {.Name = name, .LocationFloat = New DevExpress.Utils.PointFloat(x, y), .SizeF = New SizeF(width, 22.0!),
                                       .RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes, .TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight}
        If expression Is Nothing Then label.Text = caption Else label.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", expression))
        Return label
    End Function

    ''' <summary>
    ''' A bordered one-row table; cells come in (name, text) pairs, where text is an expression
    ''' when bound and a caption otherwise.
    ''' </summary>
    Friend Function PlainRow(name As String, y As Single, width As Single, bound As Boolean, ParamArray cells As String()) As XRTable
        Dim tableRow As New XRTableRow With {.Name = name & "Row"}
        For i = 0 To cells.Length - 2 Step 2
            Dim cell As New XRTableCell With {.Name = cells(i)}
            If bound Then cell.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", cells(i + 1))) Else cell.Text = cells(i + 1)
            tableRow.Cells.Add(cell)
        Next
        Dim table As New XRTable With {.Name = name, .LocationFloat = New DevExpress.Utils.PointFloat(0!, y), .SizeF = New SizeF(width, 25.0!),
                                       .Borders = DevExpress.XtraPrinting.BorderSide.All, .TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter,
                                       .RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes}
        table.Rows.Add(tableRow)
        Return table
    End Function

    ''' <summary>A band of the given height holding the controls.</summary>
    Friend Function PlainBand(Of T As {Band, New})(height As Single, ParamArray controls As XRControl()) As T
        Dim result As New T With {.HeightF = height}
        result.Controls.AddRange(controls)
        Return result
    End Function

    ''' <summary>Adds hidden parameters that the caller fills before CreateDocument.</summary>
    Friend Sub AddHiddenParameters(report As XtraReport, ParamArray names As String())
        For Each name In names
            report.Parameters.Add(New Parameter With {.Name = name, .Description = name, .Visible = False, .AllowNull = True})
        Next
    End Sub

End Module
