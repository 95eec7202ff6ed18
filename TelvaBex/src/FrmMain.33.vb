' When the form first appears, it subscribes to feature changes, shows the current private-feature
' state, then refreshes that state asynchronously.
Imports System.Data.SqlClient
Imports System.Management
Imports System.Net.Http
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraBars.Ribbon
Imports Newtonsoft.Json

Partial Public Class FrmMain
    Inherits RibbonForm

    Private Async Sub PrivateFeaturesShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Subscribing before the refresh lets any Changed event raised during RefreshAsync reach
        ' PrivateFeaturesChanged.
        AddHandler VelratoPrivateFeatures.Changed, AddressOf PrivateFeaturesChanged
        RefreshPrivateFeaturePresentation()
        Await VelratoPrivateFeatures.RefreshAsync()
    End Sub

End Class
