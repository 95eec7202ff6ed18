Imports System.Windows.Forms

' For the tests that open screens: no test may wait on a window that the code opens as a box.
Friend Module OpenedWindows
    ''' <summary>Runs act, closing and noting the caption of every other window opened meanwhile.</summary>
    Friend Function Noting(keep As Form, act As Action) As List(Of String)
        Dim opened As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each other In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot keep).ToList()
                                            opened.Add(other.Text)
                                            other.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        Return opened
    End Function
End Module
