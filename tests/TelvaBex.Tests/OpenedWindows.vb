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

    ''' <summary>The first control of the name on the form, however deep.</summary>
    Friend Function Field(form As Control, name As String) As Control
        Return form.Controls.Find(name, True).First()
    End Function

    ''' <summary>A field or property of the object, of its class or a base class, whatever its access.</summary>
    Friend Function Member(target As Object, name As String) As Object
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        Dim t = target.GetType()
        Do
            Dim f = t.GetField(name, flags)
            If f IsNot Nothing Then Return f.GetValue(target)
            Dim p = t.GetProperty(name, flags)
            If p IsNot Nothing Then Return p.GetValue(target)
            t = t.BaseType
        Loop
    End Function
End Module
