' Builds JSON text by hand: Escape and Quote turn any string into a JSON string literal, and
' Builder collects "key":value pairs into one flat object. Every Add overload funnels into AddRaw,
' which quotes the key and stores the pair; ToJson joins the pairs in insertion order and closes
' the builder against further additions.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text

Public NotInheritable Class ZaldaTorCommandJson
    Private Sub New()
    End Sub

    Public Shared Function Escape(value As String) As String
        Dim source = If(value, String.Empty)
        Dim builder As New StringBuilder(source.Length + 8)
        For Each ch As Char In source
            Select Case ch
                Case """"c
                    builder.Append("\""")
                Case "\"c
                    builder.Append("\\")
                Case vbCr
                    builder.Append("\r")
                Case vbLf
                    builder.Append("\n")
                Case vbTab
                    builder.Append("\t")
                Case Else
                    If Char.IsControl(ch) Then
                        builder.Append("\u").Append(AscW(ch).ToString("x4", CultureInfo.InvariantCulture))
                    Else
                        builder.Append(ch)
                    End If
            End Select
        Next
        Return builder.ToString()
    End Function

    Public Shared Function Quote(value As String) As String
        Return """" & Escape(value) & """"
    End Function

    Public Class Builder
        Private ReadOnly _parts As New List(Of String)()
        ''' <summary>
        ''' Set by ToJson; afterwards every add throws, though ToJson itself can be called again and
        ''' returns the same text.
        ''' </summary>
        Private _closed As Boolean

        Public Function Add(key As String, value As String) As Builder
            Return AddRaw(key, Quote(value))
        End Function

        Public Function Add(key As String, value As Integer) As Builder
            Return AddRaw(key, value.ToString(CultureInfo.InvariantCulture))
        End Function

        Public Function Add(key As String, value As Long) As Builder
            Return AddRaw(key, value.ToString(CultureInfo.InvariantCulture))
        End Function

        Public Function Add(key As String, value As Boolean) As Builder
            Return AddRaw(key, If(value, "true", "false"))
        End Function

        ''' <summary>
        ''' The raw value is inserted unchecked and keys are not deduplicated, so adding "a" twice
        ''' emits it twice.
        ''' </summary>
        Public Function AddRaw(key As String, rawJson As String) As Builder
            If _closed Then
                Throw New InvalidOperationException("The result JSON was already closed.")
            End If
            _parts.Add(Quote(key) & ":" & rawJson)
            Return Me
        End Function

        ''' <summary>
        ''' A null sequence gives [] and a null element is written as "".
        ''' </summary>
        Public Function AddList(key As String, values As IEnumerable(Of String)) As Builder
            Dim builder As New StringBuilder()
            builder.Append("[")
            Dim first = True
            For Each value As String In If(values, New String() {})
                If Not first Then
                    builder.Append(",")
                End If
                first = False
                builder.Append(Quote(value))
            Next
            builder.Append("]")
            Return AddRaw(key, builder.ToString())
        End Function

        ''' <summary>
        ''' Example: Add("n", 5).Add("ok", True).ToJson() returns {"n":5,"ok":true}; with no pairs
        ''' the result is {}.
        ''' </summary>
        Public Function ToJson() As String
            _closed = True
            Return "{" & String.Join(",", _parts.ToArray()) & "}"
        End Function
    End Class
End Class
