<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptBarcodeLabelHozmaDetails
    Inherits DevExpress.XtraReports.UI.XtraReport

    Public Sub New()
        InitializeComponent()
    End Sub

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents LblItemName As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblItemNameLine2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblPackageBarcode As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageNumber As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents HeaderLine As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents BarCodeRow01 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblItemBarcode01 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension01 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblMultiply01 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblLength01 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblArea01 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaUnit01 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaExponent01 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSequence01 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailLine01 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents BarCodeRow02 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblItemBarcode02 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension02 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblMultiply02 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblLength02 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblArea02 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaUnit02 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaExponent02 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSequence02 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailLine02 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents BarCodeRow03 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblItemBarcode03 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension03 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblMultiply03 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblLength03 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblArea03 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaUnit03 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaExponent03 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSequence03 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailLine03 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents BarCodeRow04 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblItemBarcode04 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension04 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblMultiply04 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblLength04 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblArea04 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaUnit04 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaExponent04 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSequence04 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailLine04 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents BarCodeRow05 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblItemBarcode05 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension05 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblMultiply05 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblLength05 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblArea05 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaUnit05 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaExponent05 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSequence05 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailLine05 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents BarCodeRow06 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblItemBarcode06 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension06 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblMultiply06 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblLength06 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblArea06 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaUnit06 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaExponent06 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSequence06 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailLine06 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents BarCodeRow07 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblItemBarcode07 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension07 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblMultiply07 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblLength07 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblArea07 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaUnit07 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaExponent07 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSequence07 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailLine07 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents BarCodeRow08 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblItemBarcode08 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension08 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblMultiply08 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblLength08 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblArea08 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaUnit08 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaExponent08 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSequence08 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailLine08 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents BarCodeRow09 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblItemBarcode09 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension09 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblMultiply09 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblLength09 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblArea09 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaUnit09 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaExponent09 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSequence09 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailLine09 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents BarCodeRow10 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblItemBarcode10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblMultiply10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblLength10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblArea10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaUnit10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAreaExponent10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSequence10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailLine10 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents ItemName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ItemNameLine2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents PackageBarcode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TotalArea As DevExpress.XtraReports.Parameters.Parameter
End Class
