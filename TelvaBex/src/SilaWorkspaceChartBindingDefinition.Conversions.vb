' The workspace services fill one chart binding shape and the chart presentation and snapshots
' carry the other; a binding passes between them with every shared setting copied. The series
' member exists on this shape only, so it is left empty when coming from the other.
Partial Public NotInheritable Class SilaWorkspaceChartBindingDefinition

    Public Shared Widening Operator CType(value As SilaWorkspaceChartBindingDefinition) As VelratoWorkspaceChartBindingDefinition
        If value Is Nothing Then Return Nothing
        Return New VelratoWorkspaceChartBindingDefinition With {
            .ArgumentMember = value.ArgumentMember, .ValueMember = value.ValueMember, .ChartKind = value.ChartKind,
            .DrilldownKey = value.DrilldownKey, .ArgumentCaption = value.ArgumentCaption, .ValueCaption = value.ValueCaption,
            .ArgumentFormatString = value.ArgumentFormatString, .ValueFormatString = value.ValueFormatString,
            .Availability = value.Availability}
    End Operator

    Public Shared Widening Operator CType(value As VelratoWorkspaceChartBindingDefinition) As SilaWorkspaceChartBindingDefinition
        If value Is Nothing Then Return Nothing
        Return New SilaWorkspaceChartBindingDefinition With {
            .ArgumentMember = value.ArgumentMember, .ValueMember = value.ValueMember, .SeriesMember = String.Empty,
            .ChartKind = value.ChartKind, .DrilldownKey = value.DrilldownKey, .ArgumentCaption = value.ArgumentCaption,
            .ValueCaption = value.ValueCaption, .ArgumentFormatString = value.ArgumentFormatString,
            .ValueFormatString = value.ValueFormatString, .Availability = value.Availability}
    End Operator
End Class
