' Opens screens through Open, which runs a timer that closes any modal box raised while the form
' loads. It then checks which screens stay visible afterwards.
Imports System.Windows.Forms
Imports TelvaBex

Public Class FormLayoutTests
    ' Shows the form; a modal box that its Load raises is closed as a user would close it.
    Private Shared Function Open(form As Form) As Form
        ' The timer's Tick is delivered by whichever message loop is running, including a modal
        ' box's own loop, so it can close a box that Show would otherwise wait on.
        Using closer As New Timer With {.Interval = 300}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            form.Show()
            Application.DoEvents()
        End Using
        Return form
    End Function

    <Fact>
    Public Sub ShortcutFormOpensWithTheButtonsItsCodeReads()
        Using shortcuts = Open(New FrmShortCut())
            Assert.True(shortcuts.Visible)
            Assert.Single(shortcuts.Controls.Find("SimpleButton66", True))
        End Using
    End Sub

    <Fact>
    Public Sub FormsWithoutAccessOrReportCloseWhileLoading()
        For Each form In New Form() {New FrmSheet(), New FrmReportsDesigner()}
            Using form
                Open(form)
                Assert.False(form.Visible)
            End Using
        Next
    End Sub
End Class
