Imports System.Runtime.CompilerServices

''' <summary>
''' A control's DPI. Control.DeviceDpi is read where the runtime's Windows Forms has it (Windows);
''' Mono's Windows Forms has no DeviceDpi, and there a control draws at the standard 96.
''' </summary>
Friend Module SilaControlDpi

    ' Set once the runtime has shown it has no DeviceDpi, so paint paths don't throw on every call.
    Private _deviceDpiMissing As Boolean

    Friend Function DeviceDpiOf(control As Control) As Integer
        If _deviceDpiMissing Then Return 96
        Try
            Return ReadDeviceDpi(control)
        Catch ex As MissingMethodException
            _deviceDpiMissing = True
            Return 96
        End Try
    End Function

    ' Kept apart so that a runtime without DeviceDpi fails here, where the caller catches it.
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function ReadDeviceDpi(control As Control) As Integer
        Return control.DeviceDpi
    End Function

End Module
