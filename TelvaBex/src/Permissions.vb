''' <summary>
''' Holds permission template data. A definition states which fields a template shows by exact name,
''' prefix or whole subtree, with matching exclusion lists. A profile carries name, scope, denied
''' summary, data scope, requests, direct keys, an optional discount cap and work needs. A plan
''' collects granted keys, blockers, unavailable items and a preview table. The preview form reads a
''' plan's profile, counts, preview and CanApply, and gates both applying and book selection on
''' CanApply.
''' </summary>
Public NotInheritable Class SilaPermissionTemplateDefinition
    Public ReadOnly TemplateName As String
    Public ReadOnly AllVisible As Boolean
    Public ReadOnly ExactFields As HashSet(Of String)
    Public ReadOnly PrefixFields As List(Of String)
    Public ReadOnly SubtreeFields As HashSet(Of String)
    Public ReadOnly SubtreePrefixes As List(Of String)
    Public ReadOnly ExcludedFields As HashSet(Of String)
    Public ReadOnly ExcludedPrefixes As List(Of String)
    Public ReadOnly ExcludedSubtreeFields As HashSet(Of String)
    Public ReadOnly ExcludedSubtreePrefixes As List(Of String)

    Public Sub New(templateName As String, allVisible As Boolean, exactFields As IEnumerable(Of String), prefixFields As IEnumerable(Of String),
                   Optional subtreeFields As IEnumerable(Of String) = Nothing, Optional subtreePrefixes As IEnumerable(Of String) = Nothing,
                   Optional excludedFields As IEnumerable(Of String) = Nothing, Optional excludedPrefixes As IEnumerable(Of String) = Nothing,
                   Optional excludedSubtreeFields As IEnumerable(Of String) = Nothing, Optional excludedSubtreePrefixes As IEnumerable(Of String) = Nothing)
        Me.TemplateName = templateName
        Me.AllVisible = allVisible
        ' Every list argument that is Nothing becomes empty. Exact and subtree names go into sets
        ' compared ignoring case, so "Price" and "PRICE" count once, while the prefix lists keep
        ' the given order, case and duplicates.
        Me.ExactFields = New HashSet(Of String)(If(exactFields, New String() {}), StringComparer.OrdinalIgnoreCase)
        Me.PrefixFields = New List(Of String)(If(prefixFields, New String() {}))
        Me.SubtreeFields = New HashSet(Of String)(If(subtreeFields, New String() {}), StringComparer.OrdinalIgnoreCase)
        Me.SubtreePrefixes = New List(Of String)(If(subtreePrefixes, New String() {}))
        Me.ExcludedFields = New HashSet(Of String)(If(excludedFields, New String() {}), StringComparer.OrdinalIgnoreCase)
        Me.ExcludedPrefixes = New List(Of String)(If(excludedPrefixes, New String() {}))
        Me.ExcludedSubtreeFields = New HashSet(Of String)(If(excludedSubtreeFields, New String() {}), StringComparer.OrdinalIgnoreCase)
        Me.ExcludedSubtreePrefixes = New List(Of String)(If(excludedSubtreePrefixes, New String() {}))
    End Sub
End Class

Public NotInheritable Class SilaPermissionTemplateProfile
    Public ReadOnly Name As String
    Public ReadOnly Scope As String
    Public ReadOnly DeniedSummary As String
    Public ReadOnly DataScope As SilaPermissionDataScope
    ''' <summary>
    ''' Request keys and DirectKeys entries are both compared ignoring case.
    ''' </summary>
    Public ReadOnly Requests As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly DirectKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Nothing means no discount cap; the preview prints the cap only when it has a value.
    ''' </summary>
    Public Property DiscountPercent As Decimal?
    Public Property WorkNeeds As String = ""

    Public Sub New(name As String, scope As String, denied As String, dataScope As SilaPermissionDataScope)
        Me.Name = name
        Me.Scope = scope
        DeniedSummary = denied
        Me.DataScope = dataScope
    End Sub
End Class

Public NotInheritable Class SilaPermissionTemplatePlan
    Public Property Profile As SilaPermissionTemplateProfile
    Public ReadOnly GrantedKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Blockers As New List(Of String)()
    Public ReadOnly Unavailable As New List(Of String)()
    ''' <summary>
    ''' The table starts with no columns; whoever fills it must add Resource and Function columns
    ''' for the preview's book selection to work.
    ''' </summary>
    Public ReadOnly Preview As New DataTable()

    Public ReadOnly Property CanApply As Boolean
        Get
            ' All three conditions must hold: a profile with five granted keys but one blocker
            ' cannot apply, and an empty GrantedKeys set never can.
            Return Profile IsNot Nothing AndAlso Blockers.Count = 0 AndAlso GrantedKeys.Count > 0
        End Get
    End Property
End Class
