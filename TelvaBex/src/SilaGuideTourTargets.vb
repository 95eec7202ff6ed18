' Finds the on-screen controls, ribbon and bar items, and screen regions that a guided tour points
' at, mostly by walking control trees and reading members by reflection. FindContext settles on
' one root control for a selector, first through the parents of a preferred control and then
' across every visible open form. It reports why it failed through a status string, where an empty
' string means success. NativeFormType and NativeModeStatus check that a control is in the
' expected mode and has the expected caption. FindControl, NamedBars and Member resolve targets
' under that root, and Clip trims a target's screen rectangle to what its visible ancestors
' actually show.
Option Strict On
Option Explicit On
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Friend NotInheritable Class SilaGuideTourTargets
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Compares only the simple type name, without the namespace and ignoring case, against the
    ''' type and each of its base types. So "Form" matches every form, and a Nothing type gives
    ''' False.
    ''' </summary>
    Friend Shared Function TypeMatches(ByVal type As Type, ByVal name As String) As Boolean
        Do While Not type Is Nothing
            If String.Equals(type.Name, name, StringComparison.OrdinalIgnoreCase) Then Return True
            type = type.BaseType
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Walks from the runtime type towards Object, because DeclaredOnly only sees members declared
    ''' at one level. The first level that declares a field or property named FormType_Number
    ''' decides the result, and a field wins over a property at the same level. The value is turned
    ''' into invariant text and parsed, so a Short 7 gives 7. Text such as "abc", a Nothing value or
    ''' an exception thrown by reflection gives Nothing, and base types are not tried after that.
    ''' </summary>
    Friend Shared Function NativeFormType(ByVal control As Control) As Integer?
        If control Is Nothing OrElse control.IsDisposed Then Return Nothing
        Dim controlType As Type = control.[GetType]()
        While Not controlType Is Nothing
            Dim flags As BindingFlags = BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
            Dim numberField As FieldInfo = controlType.GetField("FormType_Number", flags)
            Dim numberProperty As PropertyInfo = controlType.GetProperty("FormType_Number", flags)
            Dim rawValue As Object = Nothing
            Try
                If Not numberField Is Nothing Then
                    rawValue = numberField.GetValue(control)
                ElseIf Not numberProperty Is Nothing AndAlso numberProperty.CanRead AndAlso numberProperty.GetIndexParameters().Length = 0 Then
                    rawValue = numberProperty.GetValue(control, Nothing)
                Else
                    controlType = controlType.BaseType
                    Continue While
                End If
                Dim parsed As Integer
                If Not rawValue Is Nothing AndAlso Integer.TryParse(Convert.ToString(rawValue, System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, parsed) Then Return parsed
                Return Nothing
            Catch
                Return Nothing
            End Try
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an empty string when the control passes. A Nothing or empty expectedTypes skips the
    ''' mode check. The mode is checked before the caption, so a control failing both reports the
    ''' mode. The caption must equal the whole normalized text of the control, unlike the contains
    ''' test that FindContext uses for identity.
    ''' </summary>
    Friend Shared Function NativeModeStatus(ByVal control As Control, ByVal expectedTypes() As Integer, ByVal exactCaption As String) As String
        If Not expectedTypes Is Nothing AndAlso expectedTypes.Length > 0 Then
            Dim actual As Integer? = NativeFormType(control)
            If Not actual.HasValue Then Return "NativeModeUnknown"
            If Not expectedTypes.Contains(actual.Value) Then Return "WrongNativeMode"
        End If
        If Not String.IsNullOrWhiteSpace(exactCaption) AndAlso Not String.Equals(VelratoGuideCatalog.NormalizeArabic(control.Text), VelratoGuideCatalog.NormalizeArabic(exactCaption), StringComparison.Ordinal) Then Return "WrongNativeCaption"
        Return String.Empty
    End Function

    ''' <summary>
    ''' A tour definition with no native mode or caption constraint passes at once.
    ''' </summary>
    Friend Shared Function SourceModeFailure(ByVal def As SilaGuideTourDef, ByVal source As Control) As String
        If def.NativeFormTypes.Length = 0 AndAlso def.NativeFormCaption = String.Empty Then Return String.Empty
        If def.Identity = String.Empty OrElse def.EntryOpenBar = String.Empty AndAlso Not def.Steps.Any(Function(st) st.OpenBar <> String.Empty) Then Return "NativeEntryRequired"
        ' Identity is "TypeName@caption", so only the part before the first "@" names the owning
        ' type.
        Dim expectedType As String = def.Identity.Split("@"c)(0)
        Dim owner As Control = source
        ' The search starts at source itself and stops at the first ancestor whose type matches.
        ' When no ancestor matches, the check passes with an empty string.
        While Not owner Is Nothing
            If TypeMatches(owner.[GetType](), expectedType) Then Return NativeModeStatus(owner, def.NativeFormTypes, def.NativeFormCaption)
            owner = owner.Parent
        End While
        Return String.Empty
    End Function

    ''' <summary>
    ''' Status starts as WaitingForForm and keeps that value whenever no single match is found and
    ''' no later case changes it.
    ''' </summary>
    Friend Shared Function FindContext(ByVal selector As String, ByVal caption As String, ByVal preferred As Control, ByVal guide As Form, ByRef status As String, Optional ByVal nativeTypes() As Integer = Nothing, Optional ByVal nativeCaption As String = "") As VelratoGuideTourContext
        status = "WaitingForForm"
        Dim parts() As String = (If(selector, String.Empty)).Split("@"c)
        Dim typeName As String = parts(0)
        If typeName.Length = 0 Then
            status = "InvalidSelector"
            Return Nothing
        End If
        ' A caption inside the selector overrides the caption argument. For "PanelX@Invoice" the
        ' type must be PanelX, and the normalized "Name Text" of the control must contain
        ' "Invoice".
        Dim expectedCaption As String = If(parts.Length > 1, parts(1), caption)
        Dim matches As Func(Of Control, Boolean) = Function(c As Control) Not c Is Nothing AndAlso Not c.IsDisposed AndAlso TypeMatches(c.GetType(), typeName) AndAlso (expectedCaption = String.Empty OrElse VelratoGuideCatalog.NormalizeArabic(c.Name & " " & c.Text).Contains(VelratoGuideCatalog.NormalizeArabic(expectedCaption)))
        Dim node As Control = preferred
        ' The nearest ancestor of the right type is treated as authoritative. If it fails identity
        ' or mode, the search ends there and open forms are not scanned.
        While Not node Is Nothing
            If TypeMatches(node.[GetType](), typeName) Then
                If Not matches(node) Then
                    status = "WrongIdentity"
                    Return Nothing
                End If
                status = NativeModeStatus(node, nativeTypes, nativeCaption)
                If status <> String.Empty Then Return Nothing
                Return New VelratoGuideTourContext() With { _
                    .Root = node, _
                    .Window = node.FindForm() _
                }
            End If
            node = node.Parent
        End While
        Dim expandedMatches As New List(Of Control)()
        ' The open forms are copied into a list before they are scanned. The guide form and the
        ' tour's mask and balloon overlays are skipped, so they are never matched.
        For Each openForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If openForm.IsDisposed OrElse Not openForm.Visible OrElse Object.ReferenceEquals(openForm, guide) OrElse TypeOf openForm Is TourMaskForm OrElse TypeOf openForm Is TourBalloonForm Then Continue For
            For Each candidate As Control In Descendants(openForm)
                If matches(candidate) Then
                    ' Candidates in the wrong mode are dropped without a status. An unreadable
                    ' mode is remembered, so an empty result can report NativeModeUnknown instead
                    ' of WaitingForForm.
                    Dim nativeStatus As String = NativeModeStatus(candidate, nativeTypes, nativeCaption)
                    If nativeStatus = String.Empty Then
                        expandedMatches.Add(candidate)
                    ElseIf nativeStatus = "NativeModeUnknown" Then
                        status = nativeStatus
                    End If
                End If
            Next
        Next
        ' Only exactly one passing candidate is accepted. Two or more give AmbiguousContext, and
        ' none keeps the status set earlier.
        If expandedMatches.Count <> 1 Then
            If expandedMatches.Count > 1 Then status = "AmbiguousContext"
            Return Nothing
        End If
        status = String.Empty
        Return New VelratoGuideTourContext() With { _
            .Root = expandedMatches(0), _
            .Window = expandedMatches(0).FindForm() _
        }
    End Function

    Friend Shared Function FindControl(ByVal root As Control, ByVal name As String) As Control
        If root Is Nothing OrElse String.IsNullOrWhiteSpace(name) Then Return Nothing
        ' Take(2) is enough to detect duplicates without walking the whole tree, and a duplicated
        ' name returns Nothing just like a missing one.
        Dim matches As List(Of Control) = Descendants(root).Where(Function(c As Control) String.Equals(c.Name, name, StringComparison.Ordinal)).Take(2).ToList()
        Return If(matches.Count = 1, matches(0), Nothing)
    End Function

    ''' <summary>
    ''' Collects items with exactly this name from every ribbon under root and from every bar
    ''' manager in scope. An empty list is returned for a missing or disposed root or a blank name.
    ''' </summary>
    Friend Shared Function NamedBars(ByVal root As Control, ByVal name As String) As List(Of BarItem)
        Dim result As New List(Of BarItem)()
        Dim exactName As String = name
        If root Is Nothing OrElse root.IsDisposed OrElse String.IsNullOrWhiteSpace(exactName) Then Return result
        Dim hidden As New List(Of BarItem)()
        For Each ribbon As RibbonControl In Descendants(root).OfType(Of RibbonControl)()
            result.AddRange(ribbon.Items.OfType(Of BarItem)().Where(Function(item As BarItem) String.Equals(item.Name, exactName, StringComparison.Ordinal)))
        Next
        For Each manager As BarManager In BarManagers(root)
            result.AddRange(manager.Items.OfType(Of BarItem)().Where(Function(item As BarItem) String.Equals(item.Name, exactName, StringComparison.Ordinal)))
        Next
        ' The same item can be reached through more than one manager; dedupe by reference.
        For Each item As BarItem In result
            If Not hidden.Any(Function(kept As BarItem) Object.ReferenceEquals(kept, item)) Then hidden.Add(item)
        Next
        Return hidden
    End Function

    ' A manager is in scope when its owner sits on the same form as `root` and either
    ' root contains the manager's owner or the manager's owner contains root.
    Private Shared Function UiManagerInScope(ByVal root As Control, ByVal manager As BarManager) As Boolean
        If root Is Nothing OrElse root.IsDisposed OrElse manager Is Nothing Then Return False
        ' manager.Form is the control that owns the manager, and both it and root must sit on the
        ' same form.
        Dim managerOwner As Control = manager.Form
        If managerOwner Is Nothing OrElse managerOwner.IsDisposed Then Return False
        Dim uiForm As Form = root.FindForm()
        Dim managerForm As Form = managerOwner.FindForm()
        If uiForm Is Nothing OrElse managerForm Is Nothing OrElse Not Object.ReferenceEquals(uiForm, managerForm) Then Return False
        Dim n As Control = managerOwner
        While Not n Is Nothing
            If Object.ReferenceEquals(n, root) Then Return True
            n = n.Parent
        End While
        n = root
        While Not n Is Nothing
            If Object.ReferenceEquals(n, managerOwner) Then Return True
            n = n.Parent
        End While
        Return False
    End Function

    ''' <summary>
    ''' Reads every field whose type is a BarManager, on each descendant and at each type level that
    ''' is still a Control. Root itself is not scanned, because Descendants leaves it out. A field
    ''' holding Nothing is rejected by the scope check.
    ''' </summary>
    Friend Shared Function BarManagers(ByVal root As Control) As List(Of BarManager)
        Dim managers As New List(Of BarManager)()
        For Each ctl As Control In Descendants(root)
            Dim current As Type = ctl.[GetType]()
            While Not current Is Nothing AndAlso GetType(Control).IsAssignableFrom(current)
                For Each field As FieldInfo In current.GetFields(BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                    If GetType(BarManager).IsAssignableFrom(field.FieldType) Then
                        Dim manager As BarManager = TryCast(field.GetValue(ctl), BarManager)
                        If UiManagerInScope(root, manager) Then managers.Add(manager)
                    End If
                Next
                current = current.BaseType
            End While
        Next
        ' The same manager can be held in fields of several controls, so duplicates are removed
        ' before returning.
        Return managers.Distinct().ToList()
    End Function

    ''' <summary>
    ''' Fields are always searched, and properties only when allowScalarProperty is set. Even then,
    ''' only readable, non-indexed properties of primitive, String or Decimal type count. A matching
    ''' member on a more derived type hides one on a base type. Nothing is returned when no member
    ''' is found, but also when a field holds Nothing.
    ''' </summary>
    Friend Shared Function Member(ByVal root As Object, ByVal name As String, Optional ByVal allowScalarProperty As Boolean = False) As Object
        If root Is Nothing OrElse String.IsNullOrWhiteSpace(name) Then Return Nothing
        Dim current As Type = root.[GetType]()
        While Not current Is Nothing
            Dim flags As BindingFlags = BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
            Dim field As FieldInfo = current.GetField(name, flags)
            If Not field Is Nothing Then Return field.GetValue(root)
            If allowScalarProperty Then
                Dim prop As PropertyInfo = current.GetProperty(name, flags)
                If Not prop Is Nothing AndAlso prop.CanRead AndAlso prop.GetIndexParameters().Length = 0 AndAlso (prop.PropertyType.IsPrimitive OrElse prop.PropertyType Is GetType(String) OrElse prop.PropertyType Is GetType(Decimal)) Then Return prop.GetValue(root, Nothing)
            End If
            current = current.BaseType
        End While
        Return Nothing
    End Function

    Friend Shared Function Clip(ByVal localControl As Control, ByVal screenRect As Rectangle, ByVal context As Control) As Rectangle
        If localControl Is Nothing OrElse localControl.IsDisposed OrElse context Is Nothing OrElse context.IsDisposed OrElse Not context.Visible Then Return Rectangle.Empty
        ' Climbs from localControl to the top-level control, cutting the rectangle down to each
        ' one's client area in screen coordinates. For example, (10,10,100,50) inside a parent
        ' whose screen client area is (0,0,60,60) becomes (10,10,50,50).
        Dim chain As Control = localControl
        Dim rect As Rectangle = screenRect
        Dim inside As Boolean = False
        While Not chain Is Nothing
            ' A hidden or disposed control anywhere on the chain makes the target invisible, so
            ' the whole result is empty.
            If chain.IsDisposed OrElse Not chain.Visible Then Return Rectangle.Empty
            If Object.ReferenceEquals(chain, context) Then inside = True
            rect = Rectangle.Intersect(rect, chain.RectangleToScreen(chain.ClientRectangle))
            If rect.IsEmpty Then Return Rectangle.Empty
            chain = chain.Parent
        End While
        ' An empty rectangle is also returned when context is not on the parent chain of
        ' localControl, so a target outside the context is never highlighted.
        Return If(inside, Rectangle.Intersect(rect, context.RectangleToScreen(context.ClientRectangle)), Rectangle.Empty)
    End Function

    ''' <summary>
    ''' Yields controls lazily in depth-first pre-order, where each child comes before its own
    ''' children. Root is not yielded itself, and a disposed root yields nothing.
    ''' </summary>
    Friend Shared Iterator Function Descendants(ByVal root As Control) As IEnumerable(Of Control)
        If root Is Nothing OrElse root.IsDisposed Then Exit Function
        For Each child As Control In root.Controls
            Yield child
            For Each nested As Control In Descendants(child)
                Yield nested
            Next
        Next
    End Function
End Class
