Imports ZaldaTor.Core

Public NotInheritable Class SilaOfflineSnapshotException
    Inherits Exception

    Public ReadOnly Property Code As String

    ''' <summary>
    ''' Keeps the refusal code as its own property, so callers can branch on it without parsing the
    ''' message text.
    ''' </summary>
    Public Sub New(ByVal code As String)
        MyBase.New("Offline snapshot refused: " & code)
        Me.Code = code
    End Sub
End Class

''' <summary>
''' Plain fields with no logic; each starts at zero and changes only when callers write it.
''' </summary>
Public NotInheritable Class SilaOfflineSnapshotStats
    Public SqlCommands As Integer
    Public ConnectionOpens As Integer
    Public RowsRead As Long
    Public Elapsed As TimeSpan
End Class

Public NotInheritable Class SilaOfflineBarcodeHit
    Public Item As SilaSnapItem
    Public UnitId As Integer
End Class
