' Holds one observation's fields as strings that start out empty rather than Nothing, and derives
' two flags from ValueType.
Option Strict On
Option Explicit On
Public NotInheritable Class LabHl7Observation
    Public Property SetId As String = ""
    Public Property ValueType As String = ""
    Public Property Code As String = ""
    Public Property Name As String = ""
    Public Property CodingSystem As String = ""
    Public Property Value As String = ""
    Public Property Unit As String = ""
    Public Property ReferenceRange As String = ""
    Public Property Flags As String = ""
    Public Property ResultStatus As String = ""

    ''' <summary>
    ''' Compares ordinally while ignoring case, so "ed" or "Ed" also give True, while an empty
    ''' ValueType gives False.
    ''' </summary>
    Public ReadOnly Property IsEncapsulated As Boolean
        Get
            Return String.Equals(ValueType, "ED", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same case-insensitive check against "IS".
    ''' </summary>
    Public ReadOnly Property IsDeviceSetting As Boolean
        Get
            Return String.Equals(ValueType, "IS", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property
End Class
