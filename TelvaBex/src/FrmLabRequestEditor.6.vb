' Wraps one medical service with its optional lab approval info and a local draft flag, and works
' out its state, report flag, revoke note and status caption each time they are read. Approval
' info, when present, takes precedence over the service's own Status.
Imports System.ComponentModel
Imports DevExpress.XtraBars.Docking2010.Views
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraLayout
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports Newtonsoft.Json
Imports ZaldaTor.Core.Primitives

Partial Public Class FrmLabRequestEditor
    Inherits XtraForm

    Private NotInheritable Class ServiceChoice
        Public Property Context As MedicalServiceContext
        Public Property DisplayName As String
        Public Property SearchText As String
        Public Property Approval As LabApprovalInfo
        Public Property LocalDraft As Boolean

        Public ReadOnly Property HasReport As Boolean
            Get
                ' With approval info, a report counts only if ReportID is positive; without it,
                ' the service Status must equal "Completed".
                If Approval IsNot Nothing Then Return Approval.ReportID > 0
                Return Context.Status = "Completed"
            End Get
        End Property

        Public ReadOnly Property State As String
            Get
                If Approval IsNot Nothing AndAlso Approval.State = "Approved" Then Return "Approved"
                ' Any draft, report or pending approval line moves a non-approved choice to
                ' "InProgress"; for example, LocalDraft True with no Approval gives "InProgress".
                If LocalDraft OrElse HasReport OrElse (Approval IsNot Nothing AndAlso Approval.HasPending) Then Return "InProgress"
                Return "NotStarted"
            End Get
        End Property

        Public ReadOnly Property Approved As Boolean
            Get
                Return State = "Approved"
            End Get
        End Property

        Public ReadOnly Property RevokeNote As String
            Get
                ' The note is empty unless approval info exists, is not approved and carries a
                ' revocation time.
                If Approved OrElse Approval Is Nothing OrElse Not Approval.RevokedAt.HasValue Then Return ""
                Return "أُلغيت مصادقته" & If(String.IsNullOrWhiteSpace(Approval.RevokedByName), "", " (" & Approval.RevokedByName.Trim() & ")")
            End Get
        End Property

        Public ReadOnly Property StatusText As String
            Get
                If State = "Approved" Then Return ApprovedCaption
                ' A partial approval shows approved lines over total lines in the current culture,
                ' for example 2 of 5 as "2/5".
                If Approval IsNot Nothing AndAlso Approval.IsPartial Then
                    Return "تحت الإجراء (" & Approval.ApprovedLineCount.ToString(Globalization.CultureInfo.CurrentCulture) &
                        "/" & Approval.LineCount.ToString(Globalization.CultureInfo.CurrentCulture) & " مصادق)"
                End If
                Return UnderProcessCaption
            End Get
        End Property
    End Class
End Class
