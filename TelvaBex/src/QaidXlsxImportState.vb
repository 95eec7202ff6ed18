Partial Public Class FrmQaidMaly

    ''' <summary>
    ''' One Excel paste into the journal form: the open entry the lines are appended to (0 makes
    ''' new entries), the import profile that saves them, and the form to refresh afterwards.
    ''' </summary>
    Private NotInheritable Class QaidXlsxImportState
        Private ReadOnly _form As FrmQaidMaly
        Public TargetQaidID As Long
        Public Profile As SilaQaidLinesImportProfile

        Public Sub New(form As FrmQaidMaly)
            _form = form
        End Sub

        ''' <summary>
        ''' Runs when the import window closes: the entry the import last wrote (the appended one, or
        ''' the last new one) is opened the way a typed entry number opens it, so the form shows the
        ''' saved lines. When nothing was saved the form is left as it is.
        ''' </summary>
        Public Sub HandleImported()
            Dim savedQaidID = If(Profile Is Nothing, 0L, Profile.LastQaidID)
            If savedQaidID <= 0 OrElse _form Is Nothing OrElse _form.IsDisposed Then Return
            _form.QaidID.Text = savedQaidID.ToString(Globalization.CultureInfo.InvariantCulture)
            _form.QaidID_KeyDown(_form.QaidID, Nothing)
        End Sub
    End Class
End Class
