' The parameterless UI step the posting closures run on the form's thread through Control.Invoke.
Partial Public Class FrmFatora

    Friend Delegate Sub z()

    ' Windows message and virtual-key codes read by the key filters.
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_CHAR As Integer = &H102
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Const WM_SYSKEYUP As Integer = &H105
    Private Const VK_RETURN As Integer = &HD
    Private Const VK_ESCAPE As Integer = &H1B

    ' State of one journal posting run by azy.vnw, as its uses there show.
    Partial Friend NotInheritable Class azy
        Public vlg As FatoraJournalContext
        Public vlh, vli, vlj, vlp As Object
        Public vlk, vll As Globalization.CultureInfo
        Public vlm As String
        Public vln As Task(Of String)
        Public vlo As VelratoSalesInvoicePosting
        Public vlq As Boolean
        Public vlr As SilaDataAccess
        Public vls, vlu, vlv, vlw, vlx, vlz, vma, vmc, vmd As Object
        Public vlt, vly, vmf, vmk, vml As Decimal
        Public vmb, vme, vmn As String
        Public vmg, vmh, vmi, vmm, vmo, vmp, vmq, vmr, vms, vmt, vmu, vmv, vmw, vmx, vmz As Object
        Public vnb, vnc, vnd, vnf, vng, vnh, vni, vnj, vnk, vnp, vnq As Object
        Public vmj, vmy, vna, vne, vnm As Boolean
        Public vnl As Action(Of SqlClient.SqlConnection, SqlClient.SqlTransaction)
        Public vnn As DataTable
        ' The Finally calls vno.Trim(), so it starts as a string.
        Public vno As String = ""
        Public vnr As String
        Public vns As FrmFatora
        Public vnt, vnu As z
    End Class

    ' Runs the committed sales posting's UI step (axm.uyf) on the form's thread.
    Friend Sub PublishAtomicSalesPosting(posting As VelratoSalesInvoicePosting, context As FatoraJournalContext)
        Dim uiStep As New axm With {.uyc = context, .uyd = posting, .uye = Me}
        RunPostingUiStep(AddressOf uiStep.uyf)
    End Sub

    ' Runs the uncommitted sales posting's UI step (axn.uyi) on the form's thread.
    Friend Sub RestoreAtomicSalesDraftPresentation(context As FatoraJournalContext)
        Dim uiStep As New axn With {.uyg = context, .uyh = Me}
        RunPostingUiStep(AddressOf uiStep.uyi)
    End Sub

    Private Sub RunPostingUiStep(uiStep As z)
        If IsDisposed OrElse Not IsHandleCreated Then Return
        If InvokeRequired Then Invoke(uiStep) Else uiStep()
    End Sub

    ' The open-lease timer renews the stamp once a minute; closing the form releases it.
    Private Sub _OpenLeaseTimer_Tick(sender As Object, e As EventArgs)
        TouchOpenLease(True)
    End Sub

    Private Sub _OpenLeaseTimer_FormClosed(sender As Object, e As FormClosedEventArgs)
        ReleaseOpenLease(_openLeaseFatoraId)
        _openLeaseTimer.Stop()
        _openLeaseTimer.Dispose()
    End Sub

    Partial Friend NotInheritable Class PostingClosure
        Public Connection As SqlClient.SqlConnection
    End Class

    Partial Friend NotInheritable Class axm
        Public uyc As FatoraJournalContext
    End Class

    Partial Friend NotInheritable Class axn
        Public uyg As FatoraJournalContext
    End Class

End Class
