''' <summary>
''' One palette for printed material.
''' </summary>
Friend NotInheritable Class VelratoPrintPalette
    ''' <summary>
    ''' All eight colours are opaque greys, since three-argument FromArgb sets alpha to 255. The
    ''' light values (224 to 245) are used as fills, and the darker Rule and SoftRule as borders and
    ''' grid lines.
    ''' </summary>
    Friend Shared ReadOnly Header As Drawing.Color = Drawing.Color.FromArgb(224, 224, 224)
    Friend Shared ReadOnly Zebra As Drawing.Color = Drawing.Color.FromArgb(242, 242, 242)
    Friend Shared ReadOnly Footer As Drawing.Color = Drawing.Color.FromArgb(232, 232, 232)
    Friend Shared ReadOnly GroupRow As Drawing.Color = Drawing.Color.FromArgb(236, 236, 236)
    Friend Shared ReadOnly Box As Drawing.Color = Drawing.Color.FromArgb(245, 245, 245)
    Friend Shared ReadOnly Rule As Drawing.Color = Drawing.Color.FromArgb(160, 160, 160)
    Friend Shared ReadOnly SoftRule As Drawing.Color = Drawing.Color.FromArgb(210, 210, 210)
    Friend Shared ReadOnly GreyText As Drawing.Color = Drawing.Color.FromArgb(96, 96, 96)

    ''' <summary>
    ''' The private constructor keeps the class a holder of shared colours and routines that cannot
    ''' be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gives a tree list the print palette for its printed pages.
    ''' </summary>
    Friend Shared Sub StyleTreeForPaper(tree As DevExpress.XtraTreeList.TreeList)
        ' A missing tree is ignored, so callers can pass one without checking it first.
        If tree Is Nothing Then Return
        ' Print styles must be switched on, or the tree prints with its on-screen appearances and
        ' AppearancePrint has no effect.
        tree.OptionsPrint.UsePrintStyles = True
        Dim appearance As DevExpress.XtraTreeList.TreeListPrintAppearanceCollection = tree.AppearancePrint
        Paint(appearance.HeaderPanel, Header, Rule)
        ' Row and OddRow are both white and EvenRow takes Zebra, so printed rows alternate white
        ' and light grey.
        Paint(appearance.Row, Drawing.Color.White, SoftRule)
        Paint(appearance.OddRow, Drawing.Color.White, SoftRule)
        Paint(appearance.EvenRow, Zebra, SoftRule)
        Paint(appearance.FooterPanel, Footer, Rule)
        ' Lines is set directly rather than through Paint, so only its back colour changes and its
        ' fore and border colours stay as they were.
        appearance.Lines.BackColor = SoftRule
        appearance.Lines.Options.UseBackColor = True
    End Sub

    ''' <summary>
    ''' Each colour is set together with its Use flag, because an appearance ignores a value whose
    ''' flag is off. The text colour here is always black.
    ''' </summary>
    Private Shared Sub Paint(appearance As DevExpress.Utils.AppearanceObject, back As Drawing.Color, border As Drawing.Color)
        appearance.BackColor = back
        appearance.Options.UseBackColor = True
        appearance.ForeColor = Drawing.Color.Black
        appearance.Options.UseForeColor = True
        appearance.BorderColor = border
        appearance.Options.UseBorderColor = True
    End Sub
End Class
