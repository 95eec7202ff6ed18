''' <summary>
''' Structure helper for the hybrid final-accounts module.
''' Holds whether an amount sits on the partial side or on the total side.
''' </summary>
Friend Structure VelratoFinalAccountsPlacement
    Friend Sub New(ByVal inPartial As Boolean, ByVal amount As Decimal)
        Me._InPartial = inPartial
        Me._Amount = amount
    End Sub

    Public ReadOnly Property InPartial As Boolean
    Public ReadOnly Property Amount As Decimal
End Structure


''' <summary>
''' Final-account presentation line used when rendering the hybrid structure.
''' Child lines stay on half rows in the partial column. Parent lines and direct GL
''' lines stay on the total column.
''' </summary>
Friend NotInheritable Class VelratoFinalAccountsLine
    ''' <summary>
    ''' Creates one hybrid final-account line.
    ''' NodeId identifies a structure node.
    ''' AccountId identifies a GL line or a real account under a structure node.
    ''' </summary>
    Friend Sub New(ByVal nodeId As Integer, ByVal parentNodeId As Integer, ByVal level As Integer, ByVal depth As Integer, ByVal accountId As System.Nullable(Of Long), ByVal caption As String, ByVal partialAmount As System.Nullable(Of Decimal), ByVal totalAmount As Decimal, ByVal hasChildren As Boolean, ByVal kind As SilaFinalAccountsLineKind)
        Me._NodeId = nodeId
        Me._ParentNodeId = parentNodeId
        Me._Level = level
        Me._Depth = depth
        Me._AccountId = accountId
        Me._Caption = caption
        Me._PartialAmount = partialAmount
        Me._TotalAmount = totalAmount
        Me._HasChildren = hasChildren
        Me._Kind = kind
    End Sub

    Public ReadOnly Property NodeId As Integer
    Public ReadOnly Property ParentNodeId As Integer
    Public ReadOnly Property Level As Integer
    Public ReadOnly Property Depth As Integer
    Public ReadOnly Property AccountId As System.Nullable(Of Long)
    Public ReadOnly Property Caption As String
    ''' <summary>
    ''' The column choice never reads this value. A line can show partial while this is Nothing.
    ''' </summary>
    Public ReadOnly Property PartialAmount As System.Nullable(Of Decimal)
    Public ReadOnly Property TotalAmount As Decimal
    Public ReadOnly Property HasChildren As Boolean

    ''' <summary>
    ''' Rule 2: both child lines and GL lines that sit directly under a structure parent
    ''' belong to the partial column.
    ''' </summary>
    Public ReadOnly Property ShowsPartial As Boolean
        Get
            ' A line goes to the partial column only when it is a leaf and its ParentNodeId is
            ' above zero. A parent id of zero or less counts as a root, so a childless root GL
            ' line falls to the total column.
            Return (Not Me.HasChildren) AndAlso Me.ParentNodeId > 0
        End Get
    End Property

    ''' <summary>
    ''' Rule 1 and rule 3: all parent lines and root GL lines belong to the total column.
    ''' </summary>
    Public ReadOnly Property ShowsTotal As Boolean
        Get
            ' This is the exact complement of ShowsPartial, so every line sits in exactly one
            ' column, never both or neither.
            Return Not Me.ShowsPartial
        End Get
    End Property

    Public ReadOnly Property IsSummary As Boolean
        Get
            ' Any parent line is a summary whatever its Kind. The three computed kinds are
            ' summaries even without children. This is independent of the column, so a
            ' childless GrossProfit line under a parent is both partial and summary.
            Return Me.HasChildren OrElse Me.Kind = SilaFinalAccountsLineKind.GrossProfit OrElse Me.Kind = SilaFinalAccountsLineKind.NetProfit OrElse Me.Kind = SilaFinalAccountsLineKind.BalanceDifference
        End Get
    End Property

    Public ReadOnly Property Kind As SilaFinalAccountsLineKind
End Class
