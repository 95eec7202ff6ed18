' Declares a work-order card field descriptor and the result object returned when a work-order
' card is saved.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports System.Data.SqlClient

''' <summary>
''' حقل بطاقة أمر العمل.
''' </summary>
Public NotInheritable Class SilaWorkOrderCardField

    ''' <summary>
    ''' Read-only fields set once by the constructor.
    ''' </summary>
    Public ReadOnly Column As String
    Public ReadOnly Type As Char
    Public ReadOnly Caption As String

    Public Sub New(column As String, type As Char, caption As String)
        Me.Column = column
        Me.Type = type
        Me.Caption = caption
    End Sub

End Class

''' <summary>
''' نتيجة حفظ بطاقة أمر العمل.
''' </summary>
Public NotInheritable Class SilaWorkOrderCardResult

    Public Property WorkOrderId As Long
    Public Property DocumentNo As String = String.Empty
    Public Property NumberUsed As Boolean
    ''' <summary>
    ''' Created with the result and read-only, so entries are added to this list rather than
    ''' replacing it.
    ''' </summary>
    Public ReadOnly Property Conflicts As New List(Of String)()
    Public Property Applied As Integer

End Class
