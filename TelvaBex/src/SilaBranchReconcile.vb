' Holds the outcome of one branch-to-company reconciliation pass and turns its counts into Arabic
' display text. SilaBranchReconcileResult collects counters and a list of SilaBranchReconcileLine
' entries, one per missing document. Matched, Text and Tip are recomputed on every read from those
' values, so they reflect whatever the caller has filled in. SilaBranchReconcileNote is a smaller
' record that keeps the check time, the difference count and already-rendered text and tip
' strings.
Imports System.Globalization

''' <summary>نموذج نتيجة مطابقة الفرع مع الشركة والرسالة بتنسيق صريح.</summary>
Public NotInheritable Class SilaBranchReconcileResult

    Public Property Status As String = "ok"

    Public Property CheckedUtc As Date

    ''' <summary>أقدم مستند نظر فيه قسم آخر ثلاثة أيام عمل.</summary>
    Public Property FromDate As Date?

    Public Property Compared As Integer

    Public Property OnTheWay As Integer

    Public Property Differences As Integer

    Public Property Requeued As Integer

    Public Property Held As Integer

    Public Property Reset As Integer

    Public Property Added As Integer

    Public Property Milliseconds As Long

    Public ReadOnly Lines As New List(Of SilaBranchReconcileLine)()

    ''' <summary>النتيجة خالية من أي نقص (المستندات قيد الإرسال لا تعتبر نقصاً).</summary>
    Public ReadOnly Property Matched As Boolean
        Get
            ' Documents still on the way do not affect this; only a non-"ok" status or a nonzero
            ' Differences makes it False, e.g. Status "ok", Differences 0, OnTheWay 5 gives True.
            Return Status = "ok" AndAlso Differences = 0
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            ' Mismatch wording takes priority; the on-the-way wording is used only when matched
            ' and OnTheWay is positive, otherwise the plain matched word.
            If Not Matched Then Return SilaBranchReconcile.DifferenceText(Differences)

            Return If(OnTheWay > 0, SilaBranchReconcile.OnTheWayText(OnTheWay), "مطابق")
        End Get
    End Property

    ''' <summary>شرح عربي بسيط مع أنواع المستندات الناقصة والإجراء المتخذ.</summary>
    Public ReadOnly Property Tip As String
        Get
            If Matched Then
                ' A matched result without FromDate gets an empty tip; the invariant culture keeps
                ' the yyyy/MM/dd digits and separators independent of the user's locale.
                If Not FromDate.HasValue Then Return String.Empty

                Return "آخر ثلاثة أيام عمل من " & FromDate.Value.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture) & ": " &
                      If(OnTheWay > 0,
                          "ما وصل إلى الشركة مطابق؛ والباقي قيد الإرسال.",
                          "كل مستندات الفرع عند الشركة.")
            End If

            ' Counts missing lines per kind name; ordinal sorting gives a culture-independent
            ' order, so kinds A, A, B render as "A: 2 · B: 1".
            Dim kinds As New SortedDictionary(Of String, Integer)(StringComparer.Ordinal)
            For Each line As SilaBranchReconcileLine In Lines
                ' Blank kind names are counted together under the generic document word.
                Dim kindName = If(String.IsNullOrWhiteSpace(line.KindName), "مستند", line.KindName)
                Dim n As Integer = 0
                ' On the first occurrence TryGetValue leaves n at 0, so the count starts at 1.
                kinds.TryGetValue(kindName, n)
                kinds(kindName) = n + 1
            Next

            Dim kindParts As New List(Of String)()
            For Each item As KeyValuePair(Of String, Integer) In kinds
                kindParts.Add(item.Key & ": " & item.Value.ToString(CultureInfo.InvariantCulture))
            Next

            Dim tipText = String.Join(" · ", kindParts)
            ' Requeued and Added are reported as one resend figure, e.g. 2 requeued plus 1 added
            ' gives a phrase for 3 documents; each action line appears only when its count is
            ' positive.
            If Requeued + Added > 0 Then tipText &= vbLf & "سيُعاد الإرسال تلقائيًا: " & SilaBranchReconcile.DocumentsPhrase(Requeued + Added) & "."
            If Held > 0 Then tipText &= vbLf & "بقي في «ما بقي في الفرع»: " & SilaBranchReconcile.DocumentsPhrase(Held) & " (لم يصل إلى الشركة)."
            If Reset > 0 Then tipText &= vbLf & "سيُعاد إنشاء إرسال: " & SilaBranchReconcile.DocumentsPhrase(Reset) & "."

            Return tipText
        End Get
    End Property

End Class

''' <summary>سطر واحد يخص نقص مستند في الفرع.</summary>
Public NotInheritable Class SilaBranchReconcileLine

    Public Property Family As String = String.Empty

    Public Property KindName As String = String.Empty

    Public Property Number As String = String.Empty

    Public Property DocDate As Date?

    Public Property Why As String = String.Empty

    Public Property Fix As String = String.Empty

End Class

''' <summary>آخر نتيجة مطابقة مختصرة لتعرض في شاشات المزامنة.</summary>
Public NotInheritable Class SilaBranchReconcileNote

    ''' <summary>
    ''' Text and Tip are stored as plain strings, so the note can be shown without the lines or
    ''' counters that produced them.
    ''' </summary>
    Public Property CheckedUtc As Date

    Public Property Differences As Integer

    Public Property Text As String = String.Empty

    Public Property Tip As String = String.Empty

End Class
