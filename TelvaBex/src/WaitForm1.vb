''' <summary>The wait form the login shows through SplashScreenManager while the session loads.</summary>
Public Class WaitForm1
    Inherits DevExpress.XtraWaitForm.WaitForm
End Class
