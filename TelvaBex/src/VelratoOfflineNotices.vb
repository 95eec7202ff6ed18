''' <summary>
''' The ONE set of user-facing words for the offline/reconnect story (the
''' cross-cutting "one voice" rule in the status plan): callers must not hold
''' their own copies of these strings. The host surfaces own the exact
''' component API (property names, whether a banner string is
''' component-settable at all). Deliberately free of DevExpress/WinForms so
''' hosts of very different kinds can reference it.
''' </summary>
Public NotInheritable Class VelratoOfflineNotices
    ''' <summary>
    ''' Shared members only; no instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ' Ask dialog.
    Public Const AskText As String =
        "انقطع الاتصال بالخادم. هل تريد متابعة العمل دون اتصال؟ " &
        "تُرسل مستنداتك تلقائيًا عند عودة الاتصال."
    Public Const AskTitle As String = "العمل دون اتصال"
    Public Const AskContinue As String = "متابعة دون اتصال"
    Public Const AskWait As String = "انتظار الاتصال"

    ' Passive notice line.
    Public Const AutoLine As String =
        "انقطع الاتصال بالخادم. تعمل الآن دون اتصال، وتُرسل مستنداتك عند عودته."

    ' Reconnect notice: shown when the connection returns mid-work.
    Public Const ReconnectedNotice As String =
        "عاد الاتصال بالخادم. تُرسل مستنداتك الآن."

    ' The desk's own banner text after a reconnect, the desk-side twin of the
    ' notice above.
    Public Const ReconnectedDeskLine As String =
        "عاد الاتصال. أكمل المستند الحالي ثم عد إلى الشاشات العادية."

    ' The "work offline" button.
    Public Const ButtonCaption As String = "العمل دون اتصال"

    ' Desk banner while the data is being sent.
    Public Const WaitingFormat As String = "بانتظار المزامنة: {0}"

    ' ---------------------------------------------------------------------
    ' ONE process-wide text shown in the hosts' banners (desk labels and,
    ' where provided, main-screen labels): each host copies it on every
    ' change, so the button and the reconnect path never need host
    ' references. Empty = hosts keep their own last text. Raised on the
    ' caller's thread; hosts marshal as usual.
    Private Shared _deskTopLine As String = String.Empty
    ''' <summary>
    ''' The event is shared, so the sender is Nothing; handlers read DeskTopLine for the new text.
    ''' </summary>
    Public Shared Event DeskTopLineChanged As EventHandler

    Public Shared Property DeskTopLine As String
        Get
            Return _deskTopLine
        End Get
        Set(value As String)
            ' Null is stored as empty, so readers never see Nothing and null and empty count as
            ' the same value.
            value = If(value, String.Empty)
            ' Setting the same text raises nothing, so hosts that copy the line on every change do
            ' no repeated work.
            If String.Equals(_deskTopLine, value, StringComparison.Ordinal) Then Return
            _deskTopLine = value
            ' Raised synchronously on the setter's thread, before the setter returns.
            RaiseEvent DeskTopLineChanged(Nothing, EventArgs.Empty)
        End Set
    End Property
End Class
