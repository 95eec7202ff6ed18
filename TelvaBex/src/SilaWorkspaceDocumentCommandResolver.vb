''' <summary>
''' يحول أوامر المستندات إلى أرقام النوع بدون برود ولا تحميل ملفات شاشة.
''' الترقيم القياسي آمن داخلياً: الأوامر المعروفة يجب أن تحصل على Type المعتمد حتى لو كانت المعلومات الوصفية للبرنامج بطيئة أو غير مهيأة.
''' </summary>
Public NotInheritable Class SilaWorkspaceDocumentCommandResolver
    ''' <summary>
    ''' Command names match regardless of case. BarQaidMaly and BarQaidTaswya both map to 11, so a
    ''' type number cannot be turned back into a single command name.
    ''' </summary>
    Private Shared ReadOnly DocumentTypes As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
        {"BarFatoraPay", 1},
        {"BarFatoraShra", 2},
        {"BarFatoraReturnPay", 3},
        {"BarFatoraReturnShra", 4},
        {"BarFatoraTempPay", 5},
        {"BarFatoraFirst", 6},
        {"BarItemJard", 7},
        {"BarEsalQabd", 8},
        {"BarEsalSarf", 9},
        {"BarFatoraStore", 10},
        {"BarQaidMaly", 11},
        {"BarQaidTaswya", 11},
        {"BarEsalTahweel", 12},
        {"BarFatoraTempShra", 13},
        {"BarFatoraEntaj", 14},
        {"BarFatoraSarf", 15},
        {"BarFatoraEstelam", 16},
        {"BarFatoraGarmetraPayNo", 17},
        {"BarFatoraGarmetraShraNo", 18},
        {"BarCurrencyEsalShra", 19},
        {"BarCurrencyEsalPay", 20},
        {"BarItemJardMemo", 24},
        {"BarFinancialTxn", 25},
        {"BarQaidTaswyaCard", 1011}
    }

    ''' <summary>
    ''' Every entry here is also a DocumentTypes key; BarItemJard, BarItemJardMemo, BarQaidTaswya
    ''' and BarQaidTaswyaCard resolve to a type but are not book commands.
    ''' </summary>
    Private Shared ReadOnly BookCommands As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "BarFatoraPay", "BarFatoraShra", "BarFatoraReturnPay", "BarFatoraReturnShra", "BarFatoraTempPay",
        "BarFatoraFirst", "BarEsalQabd", "BarEsalSarf", "BarFatoraStore", "BarQaidMaly", "BarEsalTahweel",
        "BarFatoraTempShra", "BarFatoraEntaj",
        "BarFatoraSarf", "BarFatoraEstelam", "BarFatoraGarmetraPayNo", "BarFatoraGarmetraShraNo",
        "BarCurrencyEsalShra", "BarCurrencyEsalPay", "BarFinancialTxn"
    }

    ''' <summary>
    ''' The private constructor blocks instances, so the class is used only through its shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Order of precedence: a positive metadata DocumentType wins, then the trimmed command name
    ''' looked up in the table, then the fallback clamped at zero. For example, " barqaidtaswya "
    ''' with no metadata returns 11, and an unknown name with fallback -3 returns 0.
    ''' </summary>
    Public Shared Function ResolveDocumentType(commandName As String,
                                        Optional metadata As VelratoWorkspaceDocumentCommandInfo = Nothing,
                                        Optional fallbackDocumentType As Integer = 0) As Integer
        If metadata IsNot Nothing AndAlso metadata.DocumentType > 0 Then Return metadata.DocumentType

        Dim resolved As Integer
        If Not String.IsNullOrWhiteSpace(commandName) AndAlso DocumentTypes.TryGetValue(commandName.Trim(), resolved) Then
            Return resolved
        End If

        Return Math.Max(0, fallbackDocumentType)
    End Function

    Public Shared Function IsDocumentCommand(commandName As String) As Boolean
        ' Trims and ignores case like ResolveDocumentType but never looks at metadata, so a name
        ' outside the table is False even when metadata would give it a type.
        Return Not String.IsNullOrWhiteSpace(commandName) AndAlso DocumentTypes.ContainsKey(commandName.Trim())
    End Function

    Public Shared Function IsBookCommand(commandName As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(commandName) AndAlso BookCommands.Contains(commandName.Trim())
    End Function
End Class
