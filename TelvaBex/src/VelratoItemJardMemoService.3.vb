' Declares plain data holders with no logic for the memo service: a private session header with
' sheet, store, cost, shift, approval and related identifiers; a booking result; and a public
' value-correction result.
Imports DevExpress.XtraPdfViewer
Imports DevExpress.Spreadsheet
Imports Bunifu.Framework.Lib
Imports ZaldaTor
Imports Newtonsoft.Json
Imports DevExpress.LookAndFeel
Imports System.Data.SqlClient
Imports DevExpress.XtraReports.UI
Imports DevExpress.Charts.Native
Imports DevExpress.XtraEditors.TableLayout
Imports System.Net.Http
Imports System.Text.Json
Imports System
Imports DevExpress.Data.Helpers
Imports TelvaBex.VelratoItemJardFacade


Partial Public NotInheritable Class SilaItemJardMemoService

    Partial Private Class JardSessionHeader
        ''' <summary>
        ''' Private to the service, so only code inside SilaItemJardMemoService can create or
        ''' read a session header.
        ''' </summary>
        Public Property SessionID As Long
        Public Property SheetID As Long
        Public Property SheetName As String
        Public Property TblNoName As String
        Public Property StoreID As Long
        Public Property StoreName As String
        Public Property TreeCostID As Long
        Public Property TreeCostName As String
        Public Property ShiftID As Long
        Public Property SessionStatus As String
        Public Property FatoraID As Long
        Public Property DocumentNo As String
        Public Property QaidID As Long
        Public Property ApprovalMovementID As Long
        ''' <summary>
        ''' Date and time of approval are kept in two separate properties; an unset ApprovalDate
        ''' reads as Date.MinValue and ApprovalTime as TimeSpan.Zero.
        ''' </summary>
        Public Property ApprovalDate As Date
        Public Property ApprovalTime As TimeSpan
        Public Property StopFatoraQaid As Long
        Public Property SheetAdjustmentAccountID As Long
        Public Property SkipSetItemOrHesabMelsavel As Long
    End Class

    ''' <summary>
    ''' A new instance reads as a failure with SheetID 0 until Succeeded is set; Code and Message
    ''' start as empty strings, not Nothing, so they can be read without a null check.
    ''' </summary>
    Public NotInheritable Class MemoBookResult
        Public Succeeded As Boolean
        Public SheetID As Long
        Public Code As String = ""
        Public Message As String = ""
    End Class

End Class

''' <summary>
''' Nothing here computes DifferenceValue, so it holds whatever is assigned and is not kept in step
''' with ActualValue and CorrectValue.
''' </summary>
Public Class VelratoItemJardValueCorrectionResult
    Public Property FatoraID As Long
    Public Property DocumentType As Long
    Public Property SourceQaidID As Long
    Public Property CorrectionQaidID As Long
    Public Property ActualValue As Decimal
    Public Property CorrectValue As Decimal
    Public Property DifferenceValue As Decimal
    Public Property WarningMessage As String
End Class
