Imports System.Globalization
Imports System.Threading

''' <summary>
''' Plays one wave file at a time through MCI commands: open under an alias of its own, play,
''' read the mode and position, stop and close.
''' </summary>
Public NotInheritable Class SilaWavePlayer
    Implements IDisposable

    Private Shared _instances As Integer
    Private ReadOnly _mci As ISilaMciCommandExecutor
    Private ReadOnly _alias As String
    Private _open As Boolean

    Public Sub New(mci As ISilaMciCommandExecutor)
        If mci Is Nothing Then Throw New ArgumentNullException(NameOf(mci))
        _mci = mci
        _alias = "silawave" & Interlocked.Increment(_instances).ToString(CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>Stops what is playing, then plays the file from the start.</summary>
    Public Sub Play(path As String)
        StopPlayback()
        _mci.Send("open """ & path & """ type waveaudio alias " & _alias)
        _open = True
        _mci.Send("set " & _alias & " time format milliseconds")
        _mci.Send("play " & _alias)
    End Sub

    Public ReadOnly Property IsPlaying As Boolean
        Get
            Return _open AndAlso String.Equals(If(_mci.Query("status " & _alias & " mode"), "").Trim(), "playing", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>Milliseconds played so far; 0 when nothing is open or MCI answers no number.</summary>
    Public ReadOnly Property PositionMilliseconds As Long
        Get
            If Not _open Then Return 0L
            Dim position As Long
            Return If(Long.TryParse(If(_mci.Query("status " & _alias & " position"), "").Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, position), position, 0L)
        End Get
    End Property

    ''' <summary>Stops and closes the file; nothing happens when none is open.</summary>
    Public Sub StopPlayback()
        If Not _open Then Return
        _open = False
        Try
            _mci.Send("stop " & _alias)
        Finally
            _mci.Send("close " & _alias)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopPlayback()
    End Sub
End Class
