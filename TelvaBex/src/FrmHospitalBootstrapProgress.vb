''' <summary>
''' Modal dialog that runs the Work delegate on a thread-pool task once shown. It stores the return
''' value in Result, or sets Failed if the delegate throws, and refuses to close until the work has
''' finished.
''' </summary>
Friend Class FrmHospitalBootstrapProgress

    Friend Property Work As Func(Of Object)
    Friend Property Result As Object
    Friend Property Failed As Boolean
    Private _finished As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If Not _finished Then e.Cancel = True
        MyBase.OnFormClosing(e)
    End Sub

    Private Async Sub RunWork(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Me.Result = Await Threading.Tasks.Task.Run(Me.Work)
        Catch
            Me.Failed = True
        Finally
            Me._finished = True
            Me.Close()
        End Try
    End Sub

End Class
