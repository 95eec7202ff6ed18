' Hides balance values and their captions on a DevExpress report unless the LblTreeMelsavel
' parameter is given a non-empty value. HideUnavailableBalance first makes sure that parameter
' exists and is empty. It then scans leaf controls, marking balance values by name or by a Text
' binding that refers only to balance fields, and caption candidates by their text. A caption is
' kept only when IsCaptionFor links it to a marked value. Each marked control, and each table row
' made only of marked or blank cells, gets a Visible binding from BindAvailableBalanceVisibility,
' which skips controls already guarded, so repeated runs do not stack the check.
Imports DevExpress.XtraReports.UI

Friend NotInheritable Class VelratoCustomerPrintFields
    ''' <summary>
    ''' Spots a Text expression that mentions the balance parameter or field in any of three
    ''' spellings, ignoring case; ContainsOnlyBalanceFields must also pass before the control
    ''' counts.
    ''' </summary>
    Private Shared ReadOnly BalanceExpression As New System.Text.RegularExpressions.Regex("\?LblTreeMelsavel\b|\[(?:Parameters\.)?LblTreeMelsavel\]|\[TreeMelsavel\]",
                                                                                           System.Text.RegularExpressions.RegexOptions.IgnoreCase _
                                                                                         Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Captures each field reference, either ?name or the whole bracket content, so [Parameters.X]
    ''' yields "Parameters.X".
    ''' </summary>
    Private Shared ReadOnly References As New System.Text.RegularExpressions.Regex("\?(?<field>[A-Za-z_]\w*)|\[(?<field>[^\]]+)\]",
                                                                                  System.Text.RegularExpressions.RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Names a Text binding may refer to and still count as a balance value; any other reference
    ''' disqualifies the control.
    ''' </summary>
    Private Shared ReadOnly BalanceFields As New HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase) From {
        "LblTreeMelsavel", "Parameters.LblTreeMelsavel", "TreeMelsavel", "CurrName", "CurrencyCaption", "CurrencyName", "SysCurrName", "CurrID", "CurrSarf"
    }
    ''' <summary>
    ''' Compared ordinally against each control's text after it is normalised in the scan below.
    ''' </summary>
    Private Shared ReadOnly Captions As New HashSet(Of String)(System.StringComparer.Ordinal) From {
        "الرصيد", "رصيد الحساب", "الرصيد السابق", "الرصيد الحالي", "الرصيد لكم", "الرصيد عليكم", "الرصيد بعد الفاتورة"
    }

    Private Sub New()
    End Sub

    ''' <summary>
    ''' After this runs, the balance values and their captions show only when the LblTreeMelsavel
    ''' parameter is later given a non-empty value.
    ''' </summary>
    Public Shared Sub HideUnavailableBalance(ByVal report As DevExpress.XtraReports.UI.XtraReport)
        If report Is Nothing Then Exit Sub
        Dim parameterName As String = ""
        ' Clears each parameter with a matching name, keeping its stored spelling for the
        ' generated expressions.
        For Each parameter As DevExpress.XtraReports.Parameters.Parameter In report.Parameters
            If System.String.Equals(parameter.Name, "LblTreeMelsavel", System.StringComparison.OrdinalIgnoreCase) Then
                parameter.Value = ""
                parameterName = parameter.Name
            End If
        Next
        ' No such parameter: add a hidden empty string parameter so the Visible expressions still
        ' resolve.
        If parameterName = "" Then
            parameterName = "LblTreeMelsavel"
            report.Parameters.Add(New DevExpress.XtraReports.Parameters.Parameter() With {
                .Name = parameterName, .Type = GetType(System.String), .Value = "", .Visible = False
            })
        End If

        Dim balanceControls As New HashSet(Of XRControl)
        Dim captionControls As New List(Of XRControl)
        For Each control As XRControl In report.AllControls(Of XRControl)()
            ' Only leaf controls are tested; tables, rows and containers are skipped, and rows are
            ' handled at the end.
            If TypeOf control Is XRTable OrElse TypeOf control Is XRTableRow OrElse control.Controls.Count > 0 Then Continue For
            Dim isNamedBalance As Boolean = (
                System.String.Equals(control.Name, "XrLblTreeMelsavel", System.StringComparison.OrdinalIgnoreCase) OrElse
                System.String.Equals(control.Name, "LblTreeMelsavel", System.StringComparison.OrdinalIgnoreCase) OrElse
                System.String.Equals(control.Name, "TreeMelsavelCaption", System.StringComparison.OrdinalIgnoreCase))
            ' Counts only a Text binding that matches BalanceExpression and refers to nothing
            ' outside BalanceFields; e.g. [CurrName] + ' ' + [TreeMelsavel] passes, [Total] +
            ' [TreeMelsavel] does not.
            Dim isExpressionBalance As Boolean = control.ExpressionBindings.Any(
                Function(binding As ExpressionBinding)
                    Return System.String.Equals(binding.PropertyName, "Text", System.StringComparison.OrdinalIgnoreCase) _
                        AndAlso BalanceExpression.IsMatch(If(binding.Expression, "")) AndAlso ContainsOnlyBalanceFields(binding.Expression)
                End Function)
            ' Removes tatweel, surrounding spaces and trailing colons, so "X :" becomes "X" before
            ' the lookup.
            Dim text As String = If(control.Text, "").Replace("ـ", "").Trim().TrimEnd(":"c).Trim()
            If Captions.Contains(text) Then captionControls.Add(control)
            If isNamedBalance OrElse isExpressionBalance Then balanceControls.Add(control)
        Next

        ' Snapshot of the values, so captions added in this loop are not used as values for other
        ' captions.
        Dim originalBalanceControls() As XRControl = balanceControls.ToArray()
        For Each caption As XRControl In captionControls
            If originalBalanceControls.Any(Function(value As XRControl) IsCaptionFor(caption, value)) Then balanceControls.Add(caption)
        Next
        For Each control As XRControl In balanceControls
            ' Values lose their design-time text; captions keep theirs and are only made
            ' conditional.
            If Not captionControls.Contains(control) Then control.Text = ""
            BindAvailableBalanceVisibility(control, parameterName)
        Next

        ' Only hide whole table rows when none of their cells has layout content.
        For Each row As XRTableRow In report.AllControls(Of XRTableRow)()
            If row.Cells.Count = 0 Then Continue For
            Dim cells = row.Cells.Cast(Of XRTableCell)()
            ' Rows with no marked cell are left alone.
            If Not cells.Any(Function(cell As XRTableCell) balanceControls.Contains(cell)) Then Continue For
            ' E.g. a row of a caption cell, a value cell and one blank cell is hidden as a whole;
            ' a further cell with other text keeps the row.
            If cells.All(Function(cell As XRTableCell)
                             Return balanceControls.Contains(cell) OrElse (
                                System.String.IsNullOrWhiteSpace(cell.Text) AndAlso
                                cell.ExpressionBindings.Count = 0 AndAlso
                                cell.Controls.Count = 0)
                         End Function) Then BindAvailableBalanceVisibility(row, parameterName)
        Next
    End Sub

    ''' <summary>
    ''' Returns True when every reference is a balance field, including when there is none, but the
    ''' caller has already required a BalanceExpression match.
    ''' </summary>
    Private Shared Function ContainsOnlyBalanceFields(ByVal expression As String) As Boolean
        For Each match As System.Text.RegularExpressions.Match In References.Matches(If(expression, ""))
            If Not BalanceFields.Contains(match.Groups("field").Value) Then Return False
        Next
        Return True
    End Function

    Private Shared Sub BindAvailableBalanceVisibility(ByVal control As XRControl, ByVal parameterName As String)
        ' Example: "LblTreeMelsavel" gives "Not IsNullOrEmpty(?LblTreeMelsavel)".
        Dim availabilityCheck As String = "Not IsNullOrEmpty(?" & parameterName & ")"
        ' The control's current Visible binding, if it has one.
        Dim visibleBinding As DevExpress.XtraReports.UI.ExpressionBinding =
            control.ExpressionBindings.FirstOrDefault(Function(binding As ExpressionBinding) _
                System.String.Equals(binding.PropertyName, "Visible", System.StringComparison.OrdinalIgnoreCase))
        ' Already guarded, so return without wrapping the condition a second time.
        If visibleBinding IsNot Nothing AndAlso (visibleBinding.Expression IsNot Nothing AndAlso visibleBinding.Expression.IndexOf(availabilityCheck, StringComparison.OrdinalIgnoreCase) >= 0) Then Exit Sub

        ' The prior condition is kept and ANDed in: the binding's expression, or the static
        ' Visible flag as True or False when there is no binding or it is blank.
        Dim existingVisibility As String = If(visibleBinding IsNot Nothing, If(visibleBinding.Expression, ""), If(control.Visible, "True", "False"))
        If String.IsNullOrWhiteSpace(existingVisibility) Then
            existingVisibility = If(control.Visible, "True", "False")
        End If

        ' Copied to an array because bindings are removed while looping.
        For Each existing As DevExpress.XtraReports.UI.ExpressionBinding In control.ExpressionBindings.ToArray()
            If System.String.Equals(existing.PropertyName, "Visible", System.StringComparison.OrdinalIgnoreCase) Then control.ExpressionBindings.Remove(existing)
        Next
        ' E.g. a control hidden at design time gets "Not IsNullOrEmpty(?LblTreeMelsavel) And
        ' (False)" and stays hidden.
        control.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Visible", availabilityCheck & " And (" & existingVisibility & ")"))
    End Sub

    Private Shared Function IsCaptionFor(ByVal caption As XRControl, ByVal value As XRControl) As Boolean
        ' A caption must share its parent with the value and cannot be the value itself.
        If caption Is value OrElse caption.Parent IsNot value.Parent Then Return False
        ' Inside one table row any pair matches.
        If TypeOf caption.Parent Is XRTableRow Then Return True
        ' Same line when the tops differ by at most 2 units.
        If Math.Abs(caption.TopF - value.TopF) <= 2 Then Return True

        ' Otherwise the caption must sit just above: caption top 10, height 20 and value top 34
        ' give a gap of 4, inside -2 to 8, provided the two overlap horizontally.
        Dim verticalGap As Single = value.TopF - (caption.TopF + caption.HeightF)
        Dim horizontalOverlap As Single = Math.Min(caption.LeftF + caption.WidthF, value.LeftF + value.WidthF) - Math.Max(caption.LeftF, value.LeftF)
        Return verticalGap >= -2 AndAlso verticalGap <= 8 AndAlso horizontalOverlap > 0
    End Function

End Class
