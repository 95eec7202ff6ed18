''' <summary>
''' Prints a one-page A4 invoice summary laid out right to left. Twelve labels are stacked down the
''' detail band, and each gets its text from a BeforePrint expression: most read fields of the bound
''' row, and two print fixed text. The constructor only calls InitializeComponent, which builds
''' everything between BeginInit and EndInit.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class RptHospitalInvoiceSummary
    Inherits DevExpress.XtraReports.UI.XtraReport

    ''' <summary>
    ''' Its height of 40 matches the top margin set in InitializeComponent.
    ''' </summary>
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    ''' <summary>
    ''' Its height of 550 holds every label; the lowest one ends at 487 + 30 = 517.
    ''' </summary>
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    ''' <summary>
    ''' Labels are 727 wide: the 827 page width less the 50 left and 50 right margins. Changing
    ''' margins means resizing every label.
    ''' </summary>
    Friend WithEvents LblFacility As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblInvoice As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblPatient As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblClinic As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblStatement As DevExpress.XtraReports.UI.XRLabel
    ''' <summary>
    ''' Amounts use the n3 format, so 1234.5 prints as 1,234.500, with separators taken from the
    ''' current culture.
    ''' </summary>
    Friend WithEvents LblGross As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDiscount As DevExpress.XtraReports.UI.XRLabel
    ''' <summary>
    ''' Uses a 13-point font, one size above the other amount labels, and appends the currency name.
    ''' </summary>
    Friend WithEvents LblNet As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblPaid As DevExpress.XtraReports.UI.XRLabel
    ''' <summary>
    ''' Prints the supplied Remaining field as given; nothing here works it out from the net and
    ''' paid amounts.
    ''' </summary>
    Friend WithEvents LblRemaining As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblPayment As DevExpress.XtraReports.UI.XRLabel

    ''' <summary>
    ''' Bound data must supply the bracketed field names; null text fields print as empty.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.LblFacility = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblInvoice = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblPatient = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblClinic = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblStatement = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblGross = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblDiscount = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblNet = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblPaid = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblRemaining = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblPayment = New DevExpress.XtraReports.UI.XRLabel()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 40.0!
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 40.0!
        '
        'Detail
        '
        Me.Detail.HeightF = 550.0!
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.LblFacility, Me.LblTitle, Me.LblInvoice, Me.LblPatient, Me.LblClinic, Me.LblStatement, Me.LblGross, Me.LblDiscount, Me.LblNet, Me.LblPaid, Me.LblRemaining, Me.LblPayment})
        '
        'LblFacility
        '
        Me.LblFacility.Name = "LblFacility"
        Me.LblFacility.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.LblFacility.SizeF = New System.Drawing.SizeF(727.0!, 35.0!)
        Me.LblFacility.CanGrow = True
        Me.LblFacility.Font = New System.Drawing.Font("Tahoma", 18.0!)
        Me.LblFacility.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblFacility.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Facility]"))
        '
        'LblTitle
        '
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 42.0!)
        Me.LblTitle.SizeF = New System.Drawing.SizeF(727.0!, 32.0!)
        Me.LblTitle.CanGrow = True
        Me.LblTitle.Font = New System.Drawing.Font("Tahoma", 16.0!)
        Me.LblTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblTitle.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'فاتورة خدمات مختصرة'"))
        '
        'LblInvoice
        '
        Me.LblInvoice.Name = "LblInvoice"
        Me.LblInvoice.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 84.0!)
        Me.LblInvoice.SizeF = New System.Drawing.SizeF(727.0!, 30.0!)
        Me.LblInvoice.CanGrow = True
        Me.LblInvoice.Font = New System.Drawing.Font("Tahoma", 11.0!)
        Me.LblInvoice.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblInvoice.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'رقم الفاتورة: ' + ToStr([InvoiceNo]) + '     التاريخ: ' + FormatString('{0:yyyy-MM-dd}', [InvoiceDate])"))
        '
        'LblPatient
        '
        Me.LblPatient.Name = "LblPatient"
        Me.LblPatient.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 125.0!)
        Me.LblPatient.SizeF = New System.Drawing.SizeF(727.0!, 45.0!)
        Me.LblPatient.CanGrow = True
        Me.LblPatient.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LblPatient.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblPatient.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'المريض: ' + IsNull([Patient], '') + '     رقم الملف: ' + ToStr([FileNo])"))
        '
        'LblClinic
        '
        Me.LblClinic.Name = "LblClinic"
        Me.LblClinic.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 178.0!)
        Me.LblClinic.SizeF = New System.Drawing.SizeF(727.0!, 45.0!)
        Me.LblClinic.CanGrow = True
        Me.LblClinic.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LblClinic.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblClinic.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'القسم: ' + IsNull([Clinic], '') + '     الطبيب: ' + IsNull([Doctor], '')"))
        '
        'LblStatement
        '
        Me.LblStatement.Name = "LblStatement"
        Me.LblStatement.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 234.0!)
        Me.LblStatement.SizeF = New System.Drawing.SizeF(727.0!, 34.0!)
        Me.LblStatement.CanGrow = True
        Me.LblStatement.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LblStatement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblStatement.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'البيان: خدمات طبية'"))
        '
        'LblGross
        '
        Me.LblGross.Name = "LblGross"
        Me.LblGross.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 287.0!)
        Me.LblGross.SizeF = New System.Drawing.SizeF(727.0!, 30.0!)
        Me.LblGross.CanGrow = True
        Me.LblGross.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LblGross.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblGross.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الإجمالي: ' + FormatString('{0:n3}', [Gross])"))
        '
        'LblDiscount
        '
        Me.LblDiscount.Name = "LblDiscount"
        Me.LblDiscount.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 327.0!)
        Me.LblDiscount.SizeF = New System.Drawing.SizeF(727.0!, 30.0!)
        Me.LblDiscount.CanGrow = True
        Me.LblDiscount.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LblDiscount.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblDiscount.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الخصم: ' + FormatString('{0:n3}', [Discount])"))
        '
        'LblNet
        '
        Me.LblNet.Name = "LblNet"
        Me.LblNet.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 367.0!)
        Me.LblNet.SizeF = New System.Drawing.SizeF(727.0!, 30.0!)
        Me.LblNet.CanGrow = True
        Me.LblNet.Font = New System.Drawing.Font("Tahoma", 13.0!)
        Me.LblNet.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblNet.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الصافي: ' + FormatString('{0:n3}', [Net]) + ' ' + IsNull([CurrencyName], '')"))
        '
        'LblPaid
        '
        Me.LblPaid.Name = "LblPaid"
        Me.LblPaid.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 407.0!)
        Me.LblPaid.SizeF = New System.Drawing.SizeF(727.0!, 30.0!)
        Me.LblPaid.CanGrow = True
        Me.LblPaid.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LblPaid.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblPaid.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'المدفوع: ' + FormatString('{0:n3}', [Paid])"))
        '
        'LblRemaining
        '
        Me.LblRemaining.Name = "LblRemaining"
        Me.LblRemaining.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 447.0!)
        Me.LblRemaining.SizeF = New System.Drawing.SizeF(727.0!, 30.0!)
        Me.LblRemaining.CanGrow = True
        Me.LblRemaining.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LblRemaining.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblRemaining.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'المتبقي من الفاتورة: ' + FormatString('{0:n3}', [Remaining])"))
        '
        'LblPayment
        '
        Me.LblPayment.Name = "LblPayment"
        Me.LblPayment.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 487.0!)
        Me.LblPayment.SizeF = New System.Drawing.SizeF(727.0!, 30.0!)
        Me.LblPayment.CanGrow = True
        Me.LblPayment.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LblPayment.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblPayment.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'طريقة الدفع: ' + IsNull([PaymentName], '')"))
        '
        'RptHospitalInvoiceSummary
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail})
        Me.Margins = New System.Drawing.Printing.Margins(50, 50, 40, 40)   ' left, right, top, bottom
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.PageWidth = 827
        Me.PageHeight = 1169
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

End Class
