Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' This machine's serial, its public-address details and the wait picture's switches, written from their
''' callers in TelvaBex (activation, the activation mail, the support runtime).
''' </summary>
Namespace UserInfo

    Public Module Machine_Serial
        ''' <summary>This machine's fingerprint, the one PrivaFen's FingerPrint gives.</summary>
        Public Function Value() As String
            Return New PrivaFen.SecurityLibalary.FingerPrint().Value()
        End Function
    End Module

    ''' <summary>
    ''' Time from a daytime (port 13) server, a page download, and the fields of the address-lookup page
    ''' that the caller keeps in ipLookup (each field is the text after its label up to the next tag).
    ''' </summary>
    Public Module Machine_IP
        Public ipLookup As String = ""
        Public flagLocation As String = ""

        ''' <summary>The server's UTC time; DateTime.MinValue when it cannot be read.</summary>
        Public Function GetNISTTime(host As String) As DateTime
            Try
                Using client As New TcpClient(host, 13), reader As New IO.StreamReader(client.GetStream())
                    ' Daytime line: "JJJJJ YR-MO-DA HH:MM:SS ..."
                    Dim fields = reader.ReadToEnd().Trim().Split(" "c)
                    Return DateTime.ParseExact(fields(1) & " " & fields(2), "yy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                End Using
            Catch ex As Exception
                Return DateTime.MinValue
            End Try
        End Function

        ''' <summary>The page text; Nothing when it cannot be downloaded.</summary>
        Public Function DownloadData(address As Uri) As String
            Try
                Using client As New WebClient()
                    Return client.DownloadString(address)
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>The text between the first startText and the endText after it; "" when either is missing.</summary>
        Public Function ExtractSubject(source As String, startText As String, endText As String) As String
            If String.IsNullOrEmpty(source) Then Return ""
            Dim first = source.IndexOf(startText, StringComparison.OrdinalIgnoreCase)
            If first < 0 Then Return ""
            first += startText.Length
            Dim last = source.IndexOf(endText, first, StringComparison.OrdinalIgnoreCase)
            Return If(last < 0, "", source.Substring(first, last - first))
        End Function

        Private Function Field(label As String) As String
            Return WebUtility.HtmlDecode(ExtractSubject(ipLookup, label, "<")).Trim(" "c, ":"c, ChrW(160))
        End Function

        ''' <summary>ipLookup begins right after the country-name label, so the country is its first text.</summary>
        Public Function country() As String
            Return WebUtility.HtmlDecode(ExtractSubject("|" & ipLookup, "|", "<")).Trim(" "c, ChrW(160))
        End Function

        Public Function countryCode() As String
            Return Field("Country Code")
        End Function

        ''' <summary>The page's phone prefix when the page's country code is the one asked for; "" otherwise.</summary>
        Public Function phonePrefix(code As String) As String
            Return If(String.Equals(code, countryCode(), StringComparison.OrdinalIgnoreCase), Field("Phone Prefix"), "")
        End Function

        Public Function city() As String
            Return Field("City")
        End Function

        Public Function Region() As String
            Return Field("Region")
        End Function

        Public Function publicIP() As String
            Return Field("IP Address")
        End Function

        Public Function isp() As String
            Return Field("ISP")
        End Function

        Public Function netBroadband() As String
            Return Field("Broadband")
        End Function

        Public Function latitude() As String
            Return Field("Latitude")
        End Function

        Public Function longtitude() As String
            Return Field("Longitude")
        End Function
    End Module

    ''' <summary>Shows, hides, enables or disables the wait picture from any thread.</summary>
    Public Module WaitAnimation
        Public Sub SetControlEnabled(control As Control, enabled As Boolean)
            If control.InvokeRequired Then control.Invoke(New Action(Sub() control.Enabled = enabled)) Else control.Enabled = enabled
        End Sub

        Public Sub SetControlVisible(control As Control, visible As Boolean)
            If control.InvokeRequired Then control.Invoke(New Action(Sub() control.Visible = visible)) Else control.Visible = visible
        End Sub
    End Module
End Namespace
