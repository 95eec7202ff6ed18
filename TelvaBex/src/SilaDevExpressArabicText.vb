Imports DevExpress.Utils.Localization
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Localization

''' <summary>
''' Local Arabic display text for built-in DevExpress message-box buttons and
''' grid texts. Every lookup returns Nothing for an unlisted id, so the
''' previously active localizer still supplies the text for it.
''' </summary>
Friend NotInheritable Class SilaDevExpressArabicText

    ''' <summary>
    ''' This is set before either swap, so a swap that throws is never attempted again.
    ''' </summary>
    Private Shared _installed As Boolean

    Private Sub New()
    End Sub

    ' True unless the current UI culture is already Arabic.
    Friend Shared Function IsNeeded() As Boolean
        Return Not String.Equals(
            System.Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName,
            "ar", StringComparison.OrdinalIgnoreCase)
    End Function

    ' Swap each DevExpress active localizer for an Arabic overlay once.
    ' A failure leaves that localizer as it was.
    Friend Shared Sub Install()
        ' Under an Arabic UI culture nothing is marked installed, so a later call under another
        ' culture still installs.
        If Not _installed AndAlso IsNeeded() Then
            _installed = True
            Try
                ' This wraps the current localizer instead of discarding it, so unlisted ids keep
                ' their previous text. Each swap has its own Try, so an editors failure still lets
                ' the grid swap run.
                Localizer.Active = New SilaEditorsArabicLocalizer(Localizer.Active)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Trace.TraceWarning("SILA_DX_TEXT_EDITORS " & ex.[GetType]().Name)
            End Try
            Try
                GridLocalizer.Active = New SilaGridArabicLocalizer(GridLocalizer.Active)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Trace.TraceWarning("SILA_DX_TEXT_GRID " & ex.[GetType]().Name)
            End Try
        End If
    End Sub

    Friend Shared Function EditorsText(idName As String) As String
        ' Keys are StringId member names as produced by ToString(). An id not listed falls through
        ' to the wrapped localizer.
        Select Case idName
            Case "XtraMessageBoxYesButtonText" : Return "نعم"
            Case "XtraMessageBoxNoButtonText" : Return "لا"
            Case "XtraMessageBoxOkButtonText" : Return "موافق"
            Case "XtraMessageBoxCancelButtonText" : Return "إلغاء"
            Case "XtraMessageBoxAbortButtonText" : Return "إيقاف"
            Case "XtraMessageBoxRetryButtonText" : Return "إعادة المحاولة"
            Case "XtraMessageBoxIgnoreButtonText" : Return "تجاهل"
            Case Else : Return Nothing
        End Select
    End Function

    Friend Shared Function GridText(idName As String) As String
        Select Case idName
            Case "GridGroupPanelText" : Return "اسحب عنوان عمود إلى هنا للتجميع حسب هذا العمود"
            Case Else : Return Nothing
        End Select
    End Function

End Class

Friend NotInheritable Class SilaEditorsArabicLocalizer
    Inherits Localizer

    ' The previously active localizer, still used for ids not listed here.
    Private ReadOnly _original As XtraLocalizer(Of StringId)

    Friend Sub New(original As XtraLocalizer(Of StringId))
        _original = original
    End Sub

    Public Overrides Function GetLocalizedString(id As StringId) As String
        Dim text As String = SilaDevExpressArabicText.EditorsText(id.ToString())
        ' Lookup order is the overlay text, then the wrapped localizer, then the base defaults
        ' only when nothing was wrapped.
        Return If(text IsNot Nothing, text,
            If(_original IsNot Nothing, _original.GetLocalizedString(id), MyBase.GetLocalizedString(id)))
    End Function
End Class

Friend NotInheritable Class SilaGridArabicLocalizer
    Inherits GridLocalizer

    ' The previously active localizer, still used for ids not listed here.
    Private ReadOnly _original As XtraLocalizer(Of GridStringId)

    Friend Sub New(original As XtraLocalizer(Of GridStringId))
        _original = original
    End Sub

    Public Overrides Function GetLocalizedString(id As GridStringId) As String
        Dim text As String = SilaDevExpressArabicText.GridText(id.ToString())
        Return If(text IsNot Nothing, text,
            If(_original IsNot Nothing, _original.GetLocalizedString(id), MyBase.GetLocalizedString(id)))
    End Function
End Class
