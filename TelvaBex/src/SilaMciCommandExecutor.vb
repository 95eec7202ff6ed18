' Sends MCI command strings to winmm and turns any nonzero return code into an
' InvalidOperationException carrying that code and the text MCI gives for it; Send is Query with
' the answer dropped, so both raise the same way.
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>Sends MCI command strings to the Windows multimedia library (winmm).</summary>
Public NotInheritable Class SilaMciCommandExecutor
    Implements ISilaMciCommandExecutor

    <DllImport("winmm.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function mciSendString(command As String, buffer As StringBuilder, bufferSize As Integer, callback As IntPtr) As Integer
    End Function

    <DllImport("winmm.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function mciGetErrorString(errorCode As Integer, buffer As StringBuilder, bufferSize As Integer) As Boolean
    End Function

    Public Sub Send(command As String) Implements ISilaMciCommandExecutor.Send
        Query(command)
    End Sub

    ''' <summary>The command's answer; an MCI error is raised with MCI's own text.</summary>
    Public Function Query(command As String) As String Implements ISilaMciCommandExecutor.Query
        Dim answer As New StringBuilder(256)
        ' The 256-character capacity is the buffer size MCI is told it may fill, and no callback
        ' window is given.
        Dim code = mciSendString(command, answer, answer.Capacity, IntPtr.Zero)
        If code <> 0 Then
            Dim text As New StringBuilder(256)
            mciGetErrorString(code, text, text.Capacity)
            ' Invariant culture keeps the code's digits the same under any locale.
            Throw New InvalidOperationException("MCI " & code.ToString(Globalization.CultureInfo.InvariantCulture) & ": " & text.ToString())
        End If
        Return answer.ToString()
    End Function
End Class
