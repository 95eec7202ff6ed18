Imports System.Net.Http
Imports Newtonsoft.Json

Public Class MVWhatsAppPhone
    ''' <summary>
    ''' The client every lookup is sent through; it is set once in the constructor and can never be
    ''' null afterwards.
    ''' </summary>
    Private ReadOnly wasenderClient As MVWasenderClient

    Friend Sub New(wasenderClient As MVWasenderClient)
        If wasenderClient Is Nothing Then
            Throw New ArgumentNullException("wasenderClient")
        End If

        Me.wasenderClient = wasenderClient
    End Sub

    ''' <summary>
    ''' Checks the normalized form, not the raw input, so "+1 (234) 567-8901" becomes "12345678901",
    ''' eleven digits, which passes the length and digit checks; letters or dots survive
    ''' normalization and make it fail.
    ''' </summary>
    Public Function IsValidPhoneNumber(phoneNumber As String) As Boolean
        If String.IsNullOrWhiteSpace(phoneNumber) Then
            Return False
        End If

        Dim cleanNumber As String = NormalizePhoneNumber(phoneNumber)

        If String.IsNullOrWhiteSpace(cleanNumber) Then
            Return False
        End If

        ' The length bounds apply after stripping, so separators never count toward the 8 to 15
        ' character range.
        If cleanNumber.Length < 8 OrElse cleanNumber.Length > 15 Then
            Return False
        End If

        If cleanNumber.StartsWith("55") Then
            Return False
        End If

        For Each c As Char In cleanNumber
            If Not Char.IsDigit(c) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Strips only plus signs, spaces, hyphens and parentheses and keeps every other character,
    ''' which is why validation still checks each character for digits. Null or whitespace input
    ''' gives an empty string.
    ''' </summary>
    Public Function NormalizePhoneNumber(phoneNumber As String) As String
        If String.IsNullOrWhiteSpace(phoneNumber) Then
            Return String.Empty
        End If

        Dim normalizedNumber As String = phoneNumber.Trim()
        normalizedNumber = normalizedNumber.Replace("+", String.Empty)
        normalizedNumber = normalizedNumber.Replace(" ", String.Empty)
        normalizedNumber = normalizedNumber.Replace("-", String.Empty)
        normalizedNumber = normalizedNumber.Replace("(", String.Empty)
        normalizedNumber = normalizedNumber.Replace(")", String.Empty)

        Return normalizedNumber
    End Function

    ''' <summary>
    ''' Validates first and throws ArgumentException before any request is made, so invalid input
    ''' never reaches the API.
    ''' </summary>
    Public Async Function IsOnWhatsAppAsync(phoneNumber As String) As Task(Of Boolean)
        If Not IsValidPhoneNumber(phoneNumber) Then
            Throw New ArgumentException("Número de telefone inválido.", NameOf(phoneNumber))
        End If

        Try
            Dim normalizedPhone As String = Me.NormalizePhoneNumber(phoneNumber)
            ' The plus sign is put back and escaped, so the normalized "12345678901" is sent as
            ' phone=%2B12345678901.
            Dim url As String = $"/onwhatsapp/exists?phone={Uri.EscapeDataString($"+{normalizedPhone}")}"
            Dim response As HttpResponseMessage = Await wasenderClient.GetAsync(url)
            ' The body is read before the status check so that a failed call's body can be
            ' included in the error message.
            Dim jsonResponse As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New MVWhatsAppException($"Erro na API do WhatsApp: {CInt(response.StatusCode)} - {jsonResponse}")
            Else
                Dim checkResponse As MVWhatsAppPhoneCheckResponse = JsonConvert.DeserializeObject(Of MVWhatsAppPhoneCheckResponse)(jsonResponse)

                If checkResponse Is Nothing Then
                    Throw New MVWhatsAppException("Resposta inválida da API do WhatsApp.")
                Else
                    If Not checkResponse.Success Then
                        Dim strtemp As String = If(String.IsNullOrWhiteSpace(checkResponse.Message), "Erro ao verificar o número no WhatsApp.", checkResponse.Message)
                        Throw New MVWhatsAppException(strtemp)
                    End If

                    If checkResponse.Data Is Nothing Then
                        Throw New MVWhatsAppException("Resposta da API do WhatsApp sem dados.")
                    End If

                    Return checkResponse.Data.Exists
                End If
            End If
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException("Erro ao verificar o número no WhatsApp.", ex)
        End Try
    End Function
End Class

''' <summary>
''' Shape of the JSON the existence endpoint returns; Success and Data are both checked before
''' Exists is read.
''' </summary>
Public Class MVWhatsAppPhoneCheckResponse
    Public Property Success As Boolean
    Public Property Message As String
    Public Property Data As MVWhatsAppPhoneCheckData
End Class

Public Class MVWhatsAppPhoneCheckData
    Public Property Exists As Boolean
End Class
