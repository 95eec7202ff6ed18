''' <summary>
''' Describes one grid column: its field, caption, source expression, order, format, unit, summary
''' settings and display flags. IsVisible decides whether the column is shown by combining Visible,
''' IsTechnical, the technical-name list in SilaWorkspaceUiPolicy and availability. Define is the
''' factory: it turns null strings into empty ones and marks technical field names automatically.
''' </summary>
Public NotInheritable Class SilaWorkspaceGridColumnDefinition
    Public Property FieldName As String = String.Empty
    Public Property Caption As String = String.Empty
    Public Property SourceExpression As String = String.Empty
    Public Property DisplayOrder As Integer
    Public Property FormatString As String = String.Empty
    Public Property Unit As String = String.Empty
    Public Property Availability As VelratoWorkspaceMetricAvailability = VelratoWorkspaceMetricAvailability.Available
    Public Property Sensitive As Boolean
    Public Property IsTechnical As Boolean
    Public Property Visible As Boolean = True
    Public Property AllowSummary As Boolean
    Public Property SummaryKind As DevExpress.Data.SummaryItemType = DevExpress.Data.SummaryItemType.None

    ''' <summary>
    ''' Returns Availability unchanged; IsVisible reads availability through this property.
    ''' </summary>
    Public ReadOnly Property EffectiveAvailability As VelratoWorkspaceMetricAvailability
        Get
            Return Availability
        End Get
    End Property

    ''' <summary>
    ''' Example: with FieldName "StoreID" and Visible True, the column is still hidden because the
    ''' name is in the policy list, even if IsTechnical was later set to False.
    ''' </summary>
    Public ReadOnly Property IsVisible As Boolean
        Get
            Return Visible AndAlso Not IsTechnical AndAlso Not SilaWorkspaceUiPolicy.IsTechnicalFieldName(FieldName) AndAlso EffectiveAvailability = VelratoWorkspaceMetricAvailability.Available
        End Get
    End Property

    ''' <summary>
    ''' AllowSummary and SummaryKind are not set here and keep False and None; set them afterward
    ''' when a summary is wanted.
    ''' </summary>
    Public Shared Function Define(fieldName As String, caption As String, sourceExpression As String, displayOrder As Integer, Optional visible As Boolean = True, Optional sensitive As Boolean = False, Optional availability As VelratoWorkspaceMetricAvailability = VelratoWorkspaceMetricAvailability.Available, Optional formatString As String = "", Optional unit As String = "", Optional isTechnical As Boolean = False) As SilaWorkspaceGridColumnDefinition
        Return New SilaWorkspaceGridColumnDefinition() With {
            .FieldName = If(fieldName, String.Empty),
            .Caption = If(caption, String.Empty),
            .SourceExpression = If(sourceExpression, String.Empty),
            .DisplayOrder = displayOrder,
            .Visible = visible,
            .Sensitive = sensitive,
            .IsTechnical = isTechnical OrElse SilaWorkspaceUiPolicy.IsTechnicalFieldName(fieldName),
            .Availability = availability,
            .FormatString = If(formatString, String.Empty),
            .Unit = If(unit, String.Empty)}
    End Function
End Class
