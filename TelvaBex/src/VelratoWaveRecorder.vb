''' <summary>
''' Records a voice message through MCI commands under an alias of its own, like SilaWavePlayer
''' plays one. Cancel stops and closes an open recording without saving it.
''' </summary>
Public NotInheritable Class VelratoWaveRecorder
    Implements IDisposable

    Private Shared _instances As Integer
    Private ReadOnly _mci As ISilaMciCommandExecutor
    Private ReadOnly _alias As String
    Private ReadOnly _onFailure As Action(Of Exception)
    Private _open As Boolean

    ''' <summary>folder: where a recording would be saved (none is saved by Cancel); onFailure: told of
    ''' an MCI failure while closing (Nothing: ignored).</summary>
    Public Sub New(mci As ISilaMciCommandExecutor, folder As String, onFailure As Action(Of Exception))
        If mci Is Nothing Then Throw New ArgumentNullException(NameOf(mci))
        _mci = mci
        _onFailure = onFailure
        _alias = "velratorec" & Threading.Interlocked.Increment(_instances).ToString(Globalization.CultureInfo.InvariantCulture)
    End Sub

    Public Sub Cancel()
        If Not _open Then Return
        _open = False
        Try
            _mci.Send("stop " & _alias)
            _mci.Send("close " & _alias)
        Catch ex As Exception
            If _onFailure IsNot Nothing Then _onFailure(ex)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cancel()
    End Sub
End Class
