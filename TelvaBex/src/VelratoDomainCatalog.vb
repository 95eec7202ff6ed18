' Maps a loose domain label, or failing that the user's own text, onto one of a fixed set of
' canonical domain keys. NormalizeDomain normalizes and lowercases the label, then tests it
' against each key and its synonym list. If the label is empty, "unknown" or unmatched, it hands
' off to InferDomainFromText. That method tries SilaBusinessRules predicates, then fixed keyword
' lists, then the same synonym table. The shared DomainSynonyms table is built once, with its
' non-English entries assembled from hexadecimal code points by U.
Imports System.Globalization
Imports System.Text
Public NotInheritable Class VelratoDomainCatalog
    ''' <summary>
    ''' Each key is a canonical domain and its array holds the spellings that map to it; the key
    ''' comparer ignores case, but the loops below compare keys and labels with their own tests.
    ''' </summary>
    Private Shared ReadOnly DomainSynonyms As Dictionary(Of String, String()) =
        New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
            {"invoices", New String() {"invoices", "invoice", U("0627 0644 0641 0648 062A 0648 0631 0627 062A"), U("0641 0627 062A 0648 0631 0649"), U("0627 0644 0641 0648 0627 062A 064A 0631"), U("0627 0644 0641 0648 062A 0631 0647"), U("0627 0644 0641 0648 0627 062A 064A 0631 0647"), U("0627 0644 0641 0648 0627 062A 062A 064A 0631")}},
            {"sales", New String() {"sales", U("0627 0644 0645 0628 064A 0639 0627 062A"), U("0628 064A 0639"), U("0627 0644 0628 064A 0639"), U("0645 0628 064A 0639 0627 062A")}},
            {"purchases", New String() {"purchases", U("0627 0644 0645 0634 062A 0631 064A 0627 062A"), U("0634 0631 0627 0621"), U("0627 0644 0634 0631 0627 0621")}},
        {"items", New String() {"items", "item", U("0627 0644 0627 0635 0646 0627 0641"), U("0627 0644 0627 0635 0646 0627 0641"), U("0627 0644 0623 0635 0646 0627 0641"), U("0627 0644 0623 0635 0646 0627 0641"), U("0635 0646 0641"), U("0635 0646 0641")}},
        {"accounts", New String() {"accounts", "account", U("0627 0644 062D 0633 0627 0628"), U("0627 0644 062D 0633 0627 0628 0627 062A"), U("0627 0644 062D 0633 0627 0621"), U("0627 0644 062D 0633 0627 0621"), U("0627 0644 0623 0633 0645 0627 0621"), U("0627 0644 0627 0633 0645 0627 0621")}},
        {"journals", New String() {"journals", "journal", "journal movement", "daily journals", U("0627 0644 0642 064A 0648 062F"), U("0627 0644 0642 064A 0648 062F"), U(""), U(""), U(""), U("")}},
            {"receipts", New String() {"receipts", "receipt", U("0627 064A 0635 0627 0644"), U("0627 0644 0627 064A 0635 0627 0644"), U("0627 0644 0625 064A 0635 0627 0644"), U("0633 0646 062F 0627 062A 0627 0644 0642 0628 0636"), U("0627 0644 0642 0628 0636")}},
            {"inventory", New String() {"inventory", "stock", U("0627 0644 0645 062E 0632 0648 0646"), U("0627 0644 0645 062E 0627 0632 0646"), U("0645 062E 0632 0648 0646"), U("0645 062E 0632 0646"), U("0631 0635 064A 062F"), U("0627 0644 0623 0635 0646 0627 0641 0020 0627 0644 0645 062A 0627 062D 0629"), U("0627 0644 0627 0635 0646 0627 0641 0020 0627 0644 0645 062A 0627 062D 0629"), U("0627 0644 0643 0645 0627 064A 0627 062A"), U("0627 0644 0627 0635 0646 0627 0641 0020 0627 0644 0645 0631 0627 0633 0644")}},
            {"manufacturing", New String() {"manufacturing", U("0627 0644 062A 0635 0646 064A 0639"), U("0627 0644 0625 0646 062A 0627 062C"), U("0627 0644 0627 0646 062A 0627 062C")}},
            {"unknown", New String() {"unknown"}}
        }

    ''' <summary>
    ''' Private constructor so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function NormalizeDomain(value As String, userText As String) As String
        ' A Nothing label becomes an empty string before normalization, and lowercasing lets
        ' lowercase English synonyms and keys match mixed-case input.
        Dim domain = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant()
        If domain = "" OrElse String.Equals(domain, "unknown", StringComparison.OrdinalIgnoreCase) Then
            Return InferDomainFromText(userText)
        End If

        ' The first entry whose key equals the label or whose synonyms ContainsAny accepts wins,
        ' so earlier entries take precedence when a label matches several domains.
        For Each pair In DomainSynonyms
            If domain = pair.Key Then Return pair.Key
            If VelratoCanonicalTerms.ContainsAny(domain, pair.Value) Then Return pair.Key
        Next

        ' A non-empty label that matches no entry is not returned as is; the user text decides
        ' instead.
        Return InferDomainFromText(userText)
    End Function

    Public Shared Function InferDomainFromText(userText As String) As String
        ' The checks run in a fixed order, so text that satisfies several rules resolves to the
        ' earliest: receipts, then invoices, then journals, then accounts, then inventory.
        If SilaBusinessRules.IsReceiptReportText(userText) Then
            Return "receipts"
        End If

        If SilaBusinessRules.IsInvoiceReportText(userText) Then
            Return "invoices"
        End If

        If SilaBusinessRules.IsJournalMovementReportRequestText(userText) Then
            Return "journals"
        End If

        If VelratoCanonicalTerms.ContainsAny(userText, New String() {U("0627 0644 0634 062C 0631 0629"), U("0634 062C 0631 0629")}) Then
            Return "accounts"
        End If

        ' This keyword list is separate from the inventory synonyms in the table and is checked
        ' before the generic table scan, so these terms claim inventory ahead of any other domain.
        If VelratoCanonicalTerms.ContainsAny(userText, New String() {
            U("0645 062E 0632 0648 0646"),
            U("0645 062E 0627 0632 0646"),
            U("0627 0644 0645 062E 0632 0648 0646"),
            U("0627 0644 0645 062E 0627 0632 0646"),
            U("0627 0644 0631 0635 064A 062F"),
            U("0631 0635 064A 062F"),
            U("0627 0644 0627 0635 0646 0627 0641 0627 0644 0645 062A 0627 062D 0647"),
            U("0627 0644 0627 0635 0646 0627 0641 0627 0644 0645 062A 0627 062D 0020 0647"),
            U("0627 0644 0643 0645 0627 064A 0627 062A"),
            U("0643 0645 0627 064A 0647"),
            U("0645 0645 0643 0646 0647"),
            U("0627 0644 0627 0635 0646 0627 0641 0627 0644 0645 0631 0627 0633 0644"),
            U(""),
            U(""),
            U(""),
            U("")
        }) Then
            Return "inventory"
        End If

        For Each pair In DomainSynonyms
            ' The "unknown" entry is skipped so only real domains can match here; the final return
            ' supplies "unknown" when nothing does.
            If pair.Key = "unknown" Then Continue For
            If VelratoCanonicalTerms.ContainsAny(userText, pair.Value) Then Return pair.Key
        Next

        Return "unknown"
    End Function

    ''' <summary>
    ''' The list is written out by hand rather than read from DomainSynonyms, so a new domain key
    ''' must be added in both places to appear in the prompt.
    ''' </summary>
    Public Shared Function BuildPromptBlock() As String
        Dim sb As New StringBuilder()
        sb.AppendLine("Canonical domains:")
        sb.AppendLine("- sales")
        sb.AppendLine("- purchases")
        sb.AppendLine("- invoices")
        sb.AppendLine("- items")
        sb.AppendLine("- accounts")
        sb.AppendLine("- journals")
        sb.AppendLine("- receipts")
        sb.AppendLine("- inventory")
        sb.AppendLine("- manufacturing")
        sb.AppendLine("- unknown")
        ' TrimEnd drops the newline left by the last AppendLine.
        Return sb.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Turns whitespace-separated hexadecimal tokens into characters, one UTF-16 unit per token;
    ''' for example "0041 0042" yields "AB".
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim value = If(hexText, "").Trim()
        If value = "" Then Return ""
        Dim parts = value.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim sb As New StringBuilder()
        For Each part In parts
            Dim code As Integer
            ' Tokens that do not parse as hexadecimal are skipped silently rather than raising an
            ' error, so a typo shortens the string instead of failing.
            If Integer.TryParse(part, NumberStyles.HexNumber, CultureInfo.InvariantCulture, code) Then
                sb.Append(ChrW(code))
            End If
        Next

        Return sb.ToString()
    End Function
End Class
