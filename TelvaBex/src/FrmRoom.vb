' Designer half of a DevExpress room form: it declares the form's controls, its private state and
' the public properties the caller reads back as the room result. The constructor must call
' InitializeComponent before any control is used, and Dispose releases the components container.
Imports System.Data.SqlClient
Imports System.Text.Json
Imports Npgsql
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit.Commands
Imports ZaldaTor

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmRoom
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As System.ComponentModel.IContainer
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ItemCurrID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Private _fillGridVersion As Integer
    Private Const RoomGridAutoLayoutRowLimit As Integer = 300
    ''' <summary>
    ''' Both return properties are typed Object, so callers must convert them.
    ''' </summary>
    Public Property ReturnedRoomID As Object = 0
    Public Property ReturnedRoomName As Object = ""
    Dim SkipEvent = False

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only when disposing is true, and only if the container
        ' was ever created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
