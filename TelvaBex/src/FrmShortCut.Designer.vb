Partial Class FrmShortCut
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private IsLoadingShortcuts As Boolean = False
    Private IsShortcutDataReady As Boolean = False
    Private IsProcessingShortcutClicks As Boolean = False
    Private IsRefreshingHomeAssistant As Boolean = False
    Private ShortcutLoadVersion As Integer = 0
    Private LastLoadedOpenType As String = ""
    Private LastHomeAssistantRefresh As Date = Date.MinValue
    Private ReadOnly PendingShortcutClicks As Queue(Of ShortcutClickRequest) = New Queue(Of ShortcutClickRequest)()
    Private ReadOnly ButtonByName As Dictionary(Of String, DevExpress.XtraEditors.SimpleButton) = New Dictionary(Of String, DevExpress.XtraEditors.SimpleButton)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly ButtonRowByName As Dictionary(Of String, DataRow) = New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly SmartDeviceByButtonName As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ShortcutButtonHandlersAttached As Boolean = False
End Class
