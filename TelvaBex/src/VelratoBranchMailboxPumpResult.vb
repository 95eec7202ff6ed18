Imports System.Security.Cryptography
Imports System.Web.Script.Serialization

''' <summary>
''' One cycle result of the mailbox pump. Status is a token (default "off"); Detail the text
''' it renders. SnapshotMade reports whether a snapshot was made this cycle.
''' </summary>
Public NotInheritable Class VelratoBranchMailboxPumpResult

    ''' <summary>
    ''' Stays "off" until a cycle sets another token. Detail likewise starts empty rather than
    ''' Nothing.
    ''' </summary>
    Public Property Status As String = "off"

    Public Property Imported As Integer

    Public Property Rejected As Integer

    Public Property Processed As Integer

    Public Property AnswersSent As Integer

    Public Property SnapshotMade As Boolean

    Public Property Detail As String = String.Empty

End Class
