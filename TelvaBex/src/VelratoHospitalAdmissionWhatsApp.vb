' Builds the plain-text admission notice. It starts with the NewAdmissionPhrase line, adds one
' "Caption: value" line per non-blank admission field, and joins the lines with CRLF; a Nothing
' info yields only the phrase.
Imports System.Collections.Generic
Imports System.Linq

Public NotInheritable Class VelratoHospitalAdmissionWhatsApp

    Public Const NewAdmissionPhrase As String = "حالة دخول جديدة"

    Private Sub New()
    End Sub

    Public Shared Function BuildMessage(ByVal info As AdmissionInfo) As String
        Dim Lines As New List(Of String) From {NewAdmissionPhrase}

        If Not info Is Nothing Then
            AddLine(Lines, "المريض", info.SickName & If(info.SickBarcode = "", "", " (" & info.SickBarcode & ")"))
            ' Numbers and the date use the invariant culture, so the text does not change with the
            ' machine's locale.
            AddLine(Lines, "رقم الملف", info.SickNo.ToString(Globalization.CultureInfo.InvariantCulture))
            AddLine(Lines, "رقم الدخول", info.EnterNo.ToString(Globalization.CultureInfo.InvariantCulture))
            AddLine(Lines, "القسم", info.EiadaName)
            AddLine(Lines, "الغرفة", BuildRoomText(info))
            AddLine(Lines, "تاريخ الدخول", If(info.EnterAt.HasValue, info.EnterAt.Value.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture), ""))
        End If

        Return String.Join(vbCrLf, Lines)
    End Function


    ''' <summary>
    ''' Blank or whitespace values add no line, and kept values are trimmed.
    ''' </summary>
    Private Shared Sub AddLine(ByVal Lines As List(Of String), ByVal Caption As String, ByVal Value As String)
        If String.IsNullOrWhiteSpace(Value) Then Return
        Lines.Add(Caption & ": " & Value.Trim())
    End Sub

    ''' <summary>
    ''' In Visual Basic, comparing with "" also skips Nothing. Example: a room name, room 12 and bed
    ''' 3 give "name - 12 - 3".
    ''' </summary>
    Private Shared Function BuildRoomText(ByVal info As AdmissionInfo) As String
        Dim Parts As New List(Of String)
        If info.RoomName <> "" Then Parts.Add(info.RoomName)
        If info.RoomNo <> "" Then Parts.Add(info.RoomNo)
        If info.BedNo <> "" Then Parts.Add(info.BedNo)
        Return String.Join(" - ", Parts)
    End Function
End Class
