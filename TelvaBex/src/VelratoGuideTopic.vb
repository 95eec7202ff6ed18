''' <summary>
''' A single guide topic, as declared in a Guide <c>index.json</c>.
'''
''' <see cref="Forms"/> binds documentation to form instances. Each entry has the
''' shape <c>TypeName</c> or <c>TypeName@Text</c>: the bound form type plus an
''' optional text pattern that the form's name or title must contain.
''' <see cref="ParityIds"/> lists the entities the topic covers by name, such as
''' <c>table:X</c> or <c>bar:X</c>.
''' </summary>
Public NotInheritable Class VelratoGuideTopic

    ''' <summary>
    ''' Parse keeps a topic only when both Id and RelativeFile are non-empty.
    ''' </summary>
    Public Property Id As String = String.Empty
    Public Property Title As String = String.Empty

    ''' <summary>Application key the topic belongs to: <c>workspace</c> or a VelratoAppCatalog key.</summary>
    Public Property App As String = String.Empty

    ''' <summary>License tier recorded on the topic.</summary>
    Public Property License As String = String.Empty

    ''' <summary>Path of the body file, relative to the Guide root.</summary>
    Public Property RelativeFile As String = String.Empty

    ''' <summary>Only <c>ready</c> topics are listed unless the audience asks for all.</summary>
    Public Property Status As String = "ready"

    ''' <summary>True when the topic's body calls for images.</summary>
    Public Property RequiresImages As Boolean

    ''' <summary>Specific forms anchored by this topic, each as <c>TypeName</c> or <c>TypeName@Text-pattern</c>.</summary>
    Public Property Forms As String() = Array.Empty(Of String)

    ''' <summary>Entities covered by name, as <c>table:X</c> or <c>bar:X</c>.</summary>
    Public Property ParityIds As String() = Array.Empty(Of String)

    ''' <summary>Integration system types the topic applies to (empty means all).</summary>
    Public Property SystemTypes As Integer() = Array.Empty(Of Integer)

    ''' <summary>Product keys the topic applies to (empty means all).</summary>
    Public Property Products As String() = Array.Empty(Of String)

    ''' <summary>Platforms the topic appears on; empty means every platform. Topics that list surfaces without <c>desktop</c> are not shown here.</summary>
    Public Property Surfaces As String() = Array.Empty(Of String)

    ''' <summary>
    ''' The topic's entities as bar names, confined to the <c>bar:X</c> entries
    ''' of <see cref="ParityIds"/>.
    ''' </summary>
    Public Function BarNames() As String()
        ' The prefix test ignores case, and the four-character cut drops "bar:", so
        ' "BAR:Sales" gives "Sales". Other kinds such as table:X are dropped. An empty result
        ' tells Visible that the topic puts no limit on bars.
        Return ParityIds.
            Where(Function(p) p.StartsWith("bar:", StringComparison.OrdinalIgnoreCase)).
            Select(Function(p) p.Substring(4)).
            ToArray()
    End Function

End Class
