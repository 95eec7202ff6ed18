''' <summary>
''' Turns a line save result into the message shown to the user, or an empty string when no message
''' applies. Nothing, empty and saved results yield no message, and so do BUSY, SHIFT_GUARD and
''' BUDGET. A PARTY_LINK result passes its own message through. Other codes map to fixed texts, with
''' REFERENCE and Incomplete results narrowed by FocusField, and any unmatched result falls back to
''' a generic message that ends with its code.
''' </summary>
Friend NotInheritable Class SilaQaidSaveFeedback
    ''' <summary>
    ''' The private constructor leaves only the shared members usable.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True only for BUSY, SHIFT_GUARD and BUDGET. MessageFor returns an empty string for
    ''' these codes, so showing any feedback for them is left to the caller.
    ''' </summary>
    Public Shared Function IsHandledElsewhere(result As VelratoQaidLineSaveResult) As Boolean
        Return result IsNot Nothing AndAlso
            (result.ErrorCode = "BUSY" OrElse
             result.ErrorCode = "SHIFT_GUARD" OrElse
             result.ErrorCode = "BUDGET")
    End Function

    Public Shared Function MessageFor(result As VelratoQaidLineSaveResult) As String
        If result Is Nothing OrElse result.Status = SilaQaidLineSaveStatus.Empty OrElse
           result.Status = SilaQaidLineSaveStatus.Saved Then Return ""
        If IsHandledElsewhere(result) Then Return ""
        ' A PARTY_LINK result with an empty message matches no case below. It continues to the
        ' Incomplete focus check and then to the generic fallback.
        If result.ErrorCode = "PARTY_LINK" AndAlso result.ErrorMessage <> "" Then Return result.ErrorMessage
        ' Each group of codes shares one message, and codes are matched as whole strings. For
        ' example, SQL_1205 reaches the database-busy text, while an unlisted SQL_ code matches no
        ' case and goes on to the checks after this Select.
        Select Case result.ErrorCode
            Case "LINE_ORDER_UNSAVED_LINES"
                Return "أكمل حفظ تعديلات الأسطر أولًا، ثم احفظ ترتيبها."
            Case "LINE_ORDER_CHANGED", "LINE_ORDER_VERIFY"
                Return "تغيّرت أسطر القيد أثناء الحفظ. أعد فتحه لمراجعتها قبل تعديل الترتيب."
            Case "STALE_HEADER", "STALE_LINE", "LINE_SNAPSHOT_REQUIRED", "HEADER_SNAPSHOT_REQUIRED"
                Return "تغيرت البيانات المحفوظة أو يلزم إعادة تحميلها. بقيت تعديلاتك ظاهرة دون حفظ؛ احتفظ بها ثم أعد فتح القيد."
            Case "KNOWN_COMMIT_RELOAD"
                Return "تم حفظ العملية، لكن تعذر تحديث العرض بالكامل. لا تُعد الحفظ؛ أعد تحميل القيد للتحقق."
            Case "COMMIT_OUTCOME_UNKNOWN"
                Return "لم يصل تأكيد الحفظ وقد تكون العملية اكتملت. بقيت المسودة؛ أعد تحميل القيد والتحقق منه قبل محاولة الحفظ مرة أخرى."
            Case "QAID_NOTE", "MISSING_NOTE"
                Return "الرجاء إدخال شرح القيد أولاً."
            Case "READ_ONLY", "HEADER_NOT_EDITABLE"
                Return "تغيرت حالة القيد أو صلاحية تعديله. أعد فتحه للتأكد من أنه غير مرحل أو مقفل. بقي البند ظاهرًا دون حفظ."
            Case "SQL_-2", "SQL_1205", "SQL_1222", "SQL_51081", "SEQUENCE_LOCK"
                Return "قاعدة البيانات مشغولة حاليًا. لم يُحفظ البند؛ بقيت بياناته ظاهرة لإعادة المحاولة."
            Case "SQL_229", "SQL_230", "SQL_262", "SQL_15247"
                Return "حساب الاتصال بقاعدة البيانات لا يملك صلاحية حفظ القيد أو ترقيمه. راجع مسؤول النظام؛ لم تُفقد بيانات البند."
            Case "SEQUENCE_SETUP_REQUIRED", "SEQUENCE_SETUP_RESOURCE"
                Return "يلزم تجهيز إجراء ترقيم القيود في قاعدة البيانات ومنح مستخدم البرنامج صلاحية تنفيذه بواسطة مسؤول قاعدة البيانات. إعادة بناء البرنامج وحدها لا تكفي؛ بقيت بيانات البند دون حفظ."
            Case "SQL_1088"
                Return "تعذر الوصول إلى جدول ترقيم القيود أو صلاحية ترقيمه. راجع تجهيز إجراء الترقيم لدى مسؤول قاعدة البيانات؛ بقيت بيانات البند دون حفظ."
            Case "SQL_2", "SQL_20", "SQL_53", "SQL_64", "SQL_233", "SQL_4060",
                 "SQL_18456", "SQL_10053", "SQL_10054", "SQL_10060", "CONNECTION_FAILED"
                Return "تعذر الاتصال بقاعدة البيانات لحفظ البند. تحقق من الاتصال؛ بقيت بياناته ظاهرة."
            Case "SQL_207", "SQL_208", "SQL_213", "SQL_51082", "SQL_51083",
                 "NUMBER_TABLE", "LINE_ORDER_SCHEMA_REQUIRED"
                Return "بنية قاعدة البيانات أو إعداد دفتر القيود لا يطابق النسخة الحالية. راجع مسؤول النظام؛ بقي البند دون حفظ."
            Case "SQL_2601", "SQL_2627"
                Return "يوجد تعارض في ترقيم القيد. لم يُحفظ البند؛ أعد المحاولة بعد التأكد من دفتر القيود."
            Case "SQL_547", "SQL_515", "SQL_8115", "SQL_8152", "SQL_2628"
                Return "رفضت قاعدة البيانات إحدى قيم البند. راجع الحساب والقيمة والحقول المطلوبة؛ بقي البند ظاهرًا دون حفظ."
            Case "HEADER_IDENTITY", "SEQUENCE_IDENTITY"
                Return "تعذر التحقق من رقم القيد وتسلسله. أعد فتح القيد؛ بقي البند ظاهرًا دون حفظ."
            Case "REFERENCE"
                ' If FocusField matches none of these five names, REFERENCE leaves the Select
                ' without returning. It then goes through the Incomplete check and the fallback
                ' like any unmatched code.
                Select Case result.FocusField
                    Case "TreeName" : Return "الحساب المختار لم يعد موجودًا. الرجاء اختيار حساب صالح."
                    Case "TreeCostName" : Return "مركز التكلفة المختار لم يعد موجودًا. الرجاء إعادة اختياره."
                    Case "CurrName" : Return "العملة المختارة لم تعد موجودة. الرجاء إعادة اختيار العملة."
                    Case "GarmetraAmalName" : Return "أمر العمل المختار غير موجود أو موقوف. الرجاء مراجعة الاختيار."
                    Case "ProjectName" : Return "المشروع أو بنده المختار لم يعد صالحًا للسطر. الرجاء إعادة اختيار المشروع."
                End Select
        End Select

        ' An Incomplete result reaches this point only when its code matched no case above, and
        ' its message then comes from FocusField. For example, FocusField "Currma" gives the
        ' prompt about the debit or credit value, while an unlisted field falls through to the
        ' fallback.
        If result.Status = SilaQaidLineSaveStatus.Incomplete Then
            Select Case result.FocusField
                Case "Currma" : Return "الرجاء إدخال قيمة في المدين أو الدائن فقط."
                Case "TreeName" : Return "الرجاء اختيار اسم الحساب أولاً."
                Case "TreeCostName" : Return "الرجاء اختيار مركز التكلفة أولاً."
                Case "ProjectName" : Return "الرجـاء إختـيار المشروع أولاً"
                Case "CurrName", "CurrSarf" : Return "الرجاء التأكد من العملة وسعر الصرف."
                Case "Note" : Return "الرجاء إدخال البيان أولاً."
            End Select
        End If

        ' The fallback appends the raw ErrorCode, so an unmapped failure still shows which code it
        ' carried.
        Return "تعذر حفظ بند القيد. بقيت البيانات ظاهرة. رمز المتابعة: " & result.ErrorCode
    End Function

End Class
