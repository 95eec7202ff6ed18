''' <summary>
''' Aggregated counts of the lab messages that need attention.
'''
''' - Pending:    counts keyed by instrument name.
''' - Attention:  counts keyed by instrument name.
''' - AttentionMessages:  total count of messages that need attention.
''' </summary>
Public NotInheritable Class LabDeviceAttentionCounts
    ''' <summary>
    ''' Ordinal keys are case-sensitive, so instrument names that differ only in case are counted
    ''' separately.
    ''' </summary>
    Public ReadOnly Property Pending As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
    Public ReadOnly Property Attention As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
    ''' <summary>
    ''' Set on its own; nothing here keeps it equal to the sum of Attention.
    ''' </summary>
    Public Property AttentionMessages As Integer
End Class
