Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' The other side of a test: a registrar, a caller or a callee, speaking SIP text over its own
''' UDP socket on 127.0.0.1. Waiting pumps the window's message loop, so the phone's events run.
''' </summary>
Friend Class SipPeer
    Implements IDisposable

    Friend ReadOnly Client As UdpClient
    Friend ReadOnly Port As Integer
    ''' <summary>
    ''' Messages already read off the socket but not yet asked for, kept in arrival order, so a
    ''' WaitFor for one start line does not drop others read in the same pass.
    ''' </summary>
    Private Pending As New List(Of SipText)

    Friend Sub New(ByVal port As Integer)
        Me.Port = port
        Client = New UdpClient(New IPEndPoint(IPAddress.Loopback, port))
    End Sub

    Friend ReadOnly Property Uri(ByVal user As String) As String
        Get
            Return "sip:" & user & "@127.0.0.1:" & Port
        End Get
    End Property

    ''' <summary>
    ''' The next message whose first line starts with start ("INVITE", "SIP/2.0 200"), or Nothing.
    ''' </summary>
    Friend Function WaitFor(ByVal start As String, Optional ByVal milliseconds As Integer = 6000) As SipText
        ' Each poll drains every waiting datagram and keeps as SipText those whose first byte is a
        ' letter. It then looks for the oldest pending message with the wanted start, and
        ' Phone.WaitFor repeats this until a match turns up or milliseconds pass.
        Dim found As SipText = Nothing
        Phone.WaitFor(Function()
                          While Client.Available > 0
                              Dim from As New IPEndPoint(IPAddress.Any, 0)
                              Dim data As Byte() = Client.Receive(from)
                              If data.Length > 0 AndAlso Char.IsLetter(ChrW(data(0))) Then Pending.Add(New SipText(Encoding.ASCII.GetString(data), from))
                          End While
                          found = Pending.FirstOrDefault(Function(m) m.FirstLine.StartsWith(start))
                          Return found IsNot Nothing
                      End Function, milliseconds)
        ' Removing the match stops it from being returned twice; on timeout Nothing is returned
        ' and Pending is left as it was.
        If found IsNot Nothing Then Pending.Remove(found)
        Return found
    End Function

    Friend Sub Send(ByVal text As String, ByVal destination As IPEndPoint)
        Dim data As Byte() = Encoding.ASCII.GetBytes(text)
        Client.Send(data, data.Length, destination)
    End Sub

    ''' <summary>
    ''' Answers a request; a To tag is added to answers above 100.
    ''' </summary>
    Friend Sub Reply(ByVal request As SipText, ByVal code As Integer, ByVal reason As String, Optional ByVal headers As String = "", Optional ByVal body As String = "")
        Dim toValue As String = request.Header("To")
        If code > 100 AndAlso Not toValue.Contains("tag=") Then toValue &= ";tag=peer"
        ' Every Via is echoed in order, along with From, Call-ID and CSeq, so the phone can match
        ' the response to its transaction. A default Contact is added unless headers brings its
        ' own, and headers must end with CRLF because Content-Length follows it directly.
        Dim text As String = "SIP/2.0 " & code & " " & reason & vbCrLf &
            String.Join("", request.Headers("Via").Select(Function(v) "Via: " & v & vbCrLf)) &
            "From: " & request.Header("From") & vbCrLf & "To: " & toValue & vbCrLf &
            "Call-ID: " & request.Header("Call-ID") & vbCrLf & "CSeq: " & request.Header("CSeq") & vbCrLf &
            If(headers.Contains("Contact:"), "", "Contact: <" & Uri("peer") & ">" & vbCrLf) & headers
        ' The answer goes to the address the request datagram came from, not to the address in its
        ' Via.
        Send(WithBody(text, body), request.Source)
    End Sub

    ''' <summary>
    ''' Sends a request of a dialog that this peer started as callId, to the phone at phonePort.
    ''' </summary>
    Friend Sub Request(ByVal method As String, ByVal phonePort As Integer, ByVal callId As String, ByVal cseq As Integer, Optional ByVal toTag As String = "", Optional ByVal headers As String = "", Optional ByVal body As String = "")
        ' The branch joins callId and cseq, so callId c1 with CSeq 2 gives z9hG4bKc12. From always
        ' carries tag peer, and To carries a tag only when toTag is given.
        Dim text As String = method & " sip:alice@127.0.0.1:" & phonePort & " SIP/2.0" & vbCrLf &
            "Via: SIP/2.0/UDP 127.0.0.1:" & Port & ";branch=z9hG4bK" & callId & cseq & vbCrLf &
            "From: <" & Uri("peer") & ">;tag=peer" & vbCrLf &
            "To: <sip:alice@127.0.0.1:" & phonePort & ">" & If(toTag.Length > 0, ";tag=" & toTag, "") & vbCrLf &
            "Call-ID: " & callId & vbCrLf & "CSeq: " & cseq & " " & method & vbCrLf &
            "Contact: <" & Uri("peer") & ">" & vbCrLf & "Max-Forwards: 70" & vbCrLf & headers
        Send(WithBody(text, body), New IPEndPoint(IPAddress.Loopback, phonePort))
    End Sub

    Friend Shared Function Sdp(ByVal rtpPort As Integer, Optional ByVal payloadTypes As String = "0 8", Optional ByVal direction As String = "sendrecv") As String
        ' With rtpPort 4000 the media line reads m=audio 4000 RTP/AVP 0 8, offering the static
        ' payload types 0 (PCMU) and 8 (PCMA).
        Return "v=0" & vbCrLf & "o=- 1 1 IN IP4 127.0.0.1" & vbCrLf & "s=-" & vbCrLf & "c=IN IP4 127.0.0.1" & vbCrLf &
            "t=0 0" & vbCrLf & "m=audio " & rtpPort & " RTP/AVP " & payloadTypes & vbCrLf & "a=" & direction & vbCrLf
    End Function

    Private Shared Function WithBody(ByVal text As String, ByVal body As String) As String
        ' Only a body starting with v=0 is labelled as SDP. Content-Length counts characters,
        ' which matches bytes because the text is sent as ASCII, and the blank line that ends the
        ' headers is written even for an empty body.
        If body.Length > 0 Then text &= If(body.StartsWith("v=0"), "Content-Type: application/sdp" & vbCrLf, "")
        Return text & "Content-Length: " & body.Length & vbCrLf & vbCrLf & body
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Client.Close()
    End Sub
End Class

''' <summary>
''' A SIP message as text, with its headers by name.
''' </summary>
Friend Class SipText
    Friend ReadOnly Text As String
    Friend ReadOnly Source As IPEndPoint
    Friend ReadOnly FirstLine As String
    Friend ReadOnly Body As String
    Private ReadOnly Lines As New List(Of KeyValuePair(Of String, String))

    Friend Sub New(ByVal text As String, ByVal source As IPEndPoint)
        Me.Text = text
        Me.Source = source
        ' Splitting into at most two parts cuts at the first blank line only, so a body that
        ' contains blank lines stays whole.
        Dim parts As String() = text.Split({vbCrLf & vbCrLf}, 2, StringSplitOptions.None)
        Body = If(parts.Length > 1, parts(1), "")
        Dim headerLines As String() = parts(0).Split({vbCrLf}, StringSplitOptions.None)
        FirstLine = headerLines(0)
        For Each line As String In headerLines.Skip(1)
            Dim colon As Integer = line.IndexOf(":"c)
            ' Lines without a colon, or starting with one, are skipped; repeated headers such as
            ' Via are all kept in order.
            If colon > 0 Then Lines.Add(New KeyValuePair(Of String, String)(line.Substring(0, colon).Trim, line.Substring(colon + 1).Trim))
        Next
    End Sub

    Friend Function Headers(ByVal name As String) As IEnumerable(Of String)
        ' Header names compare without regard to case, so via matches Via.
        Return Lines.Where(Function(l) String.Equals(l.Key, name, StringComparison.OrdinalIgnoreCase)).Select(Function(l) l.Value)
    End Function

    Friend Function Header(ByVal name As String) As String
        ' A missing header gives an empty string, never Nothing.
        Return If(Headers(name).FirstOrDefault(), "")
    End Function

    ''' <summary>
    ''' The tag parameter of a From or To header.
    ''' </summary>
    Friend Function Tag(ByVal name As String) As String
        ' Takes the text after the first tag=, so a header ending in ;tag=peer gives peer. The
        ' header must contain tag=, because with only one part index 1 is out of range.
        Return Header(name).Split({"tag="}, StringSplitOptions.None)(1)
    End Function
End Class
