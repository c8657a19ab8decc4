Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>
''' Media tests drive real RTP over loopback UDP and check audio through the form's energy bars, the
''' SDK's play state and recorded WAV files.
''' </summary>
Public Class MediaTests

    ''' <summary>
    ''' Writes a WAV file of a 440 Hz tone: mono PCM at the given rate and sample size.
    ''' </summary>
    Private Shared Function WriteTone(ByVal seconds As Double, Optional ByVal rate As Integer = 16000, Optional ByVal bits As Short = 16) As String
        ' Each call returns a new temp file, so tests never share or overwrite a tone file.
        Dim path As String = IO.Path.GetTempFileName()
        Dim count As Integer = CInt(rate * seconds)
        Using w As New BinaryWriter(File.Create(path))
            ' Example: 0.8 s at the defaults gives 12800 samples and 25600 data bytes. The RIFF
            ' size is then 36 + 25600.
            Dim dataSize As Integer = count * bits \ 8
            w.Write("RIFF".ToCharArray()) : w.Write(36 + dataSize) : w.Write("WAVEfmt ".ToCharArray())
            ' These are the format fields of a standard 44-byte WAV header: format size 16, PCM
            ' (1), mono (1), sample rate, byte rate and block align. For 16-bit mono at 16000 Hz,
            ' the byte rate is 32000 and the block align is 2.
            w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(rate) : w.Write(rate * bits \ 8)
            w.Write(CShort(bits \ 8)) : w.Write(bits) : w.Write("data".ToCharArray()) : w.Write(dataSize)
            For i As Integer = 0 To count - 1
                Dim value As Double = Math.Sin(2 * Math.PI * 440 * i / rate)
                ' 16-bit samples swing ±16000 around zero. Any other size is written as unsigned
                ' bytes of 128±100, which is how the 8-bit file for the refusal test is made.
                If bits = 16 Then w.Write(CShort(value * 16000)) Else w.Write(CByte(128 + value * 100))
            Next
        End Using
        Return path
    End Function

    ''' <summary>
    ''' Sends loud A-law RTP packets to the phone, one every 20 ms.
    ''' </summary>
    Private Shared Sub SendAudio(ByVal rtp As UdpClient, ByVal phonePort As Integer, ByVal packets As Integer)
        For n As Integer = 1 To packets
            ' 172 bytes are a 12-byte RTP header plus 160 payload bytes. At 8000 samples per
            ' second that is 20 ms of audio per packet.
            Dim packet(171) As Byte
            ' Version 2 (&H80) and payload type 8. The sequence and timestamp change by 1 each
            ' packet, and only their low bytes are set, wrapping every 256 packets.
            packet(0) = &H80 : packet(1) = 8 : packet(3) = CByte(n Mod 256) : packet(7) = CByte(n Mod 256)
            For i As Integer = 12 To 171
                packet(i) = If(i Mod 2 = 0, &HAA, &H2A)
            Next
            rtp.Send(packet, packet.Length, New IPEndPoint(IPAddress.Loopback, phonePort))
            ' The condition is never true, so this pumps the message loop for the full 20 ms. That
            ' paces the packets and lets the form update meanwhile.
            Phone.WaitFor(Function() False, 20)
        Next
    End Sub

    ''' <summary>
    ''' The payloads of the RTP packets that arrived, each as the bytes after the header.
    ''' </summary>
    Private Shared Function ReceivedPayloads(ByVal rtp As UdpClient) As List(Of Byte())
        Dim payloads As New List(Of Byte())
        Dim from As New IPEndPoint(IPAddress.Any, 0)
        While rtp.Available > 0
            ' Drains only what is already queued, and so does not wait. The fixed Skip(12) assumes
            ' headers without CSRC entries or extensions.
            payloads.Add(rtp.Receive(from).Skip(12).ToArray())
        End While
        Return payloads
    End Function

    Private Shared Function RtpPort(ByVal invite As SipText) As Integer
        ' The port is read from the phone's own SDP offer, so it is the phone's RTP port that
        ' audio must be sent to.
        Return CInt(Regex.Match(invite.Body, "m=audio (\d+)").Groups(1).Value)
    End Function

    <Fact>
    Public Sub FilePlaysToTheSpeakerWithoutACallAndStops()
        Phone.SetAccount("alice", 15250)
        Using phone As New Phone()
            phone.Initialize()
            phone.Form.TbPlayFile.Text = WriteTone(0.8)
            phone.Form.BtnStartPlaying.PerformClick()
            Assert.Equal("Started playing file on line# 0", phone.Status)
            Assert.True(phone.Sdk.IsPlaying)
            Assert.True(Phone.WaitFor(Function() phone.Form.PbSpeakerEnergy.Value > 0))
            ' The 0.8 s file ends on its own. The status reports the stop and the speaker bar
            ' falls back to 0.
            Assert.True(Phone.WaitFor(Function() phone.Status = "Stopped playing file on line# 0"))
            Assert.True(Phone.WaitFor(Function() phone.Form.PbSpeakerEnergy.Value = 0))

            phone.Form.TbPlayFile.Text = WriteTone(5)
            phone.Form.BtnStartPlaying.PerformClick()
            phone.Form.BtnStopPlaying.PerformClick()
            ' The 1000 ms limit is far shorter than the 5 s file, so passing shows that Stop cut
            ' playback short.
            Assert.True(Phone.WaitFor(Function() phone.Status = "Stopped playing file on line# 0", 1000))
            Assert.False(phone.Sdk.IsPlaying)
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub MissingOrWrongFilesAreRefusedUnlessTheRingtoneStandsIn()
        Phone.SetAccount("alice", 15252)
        Using phone As New Phone()
            phone.Initialize()
            phone.Form.TbPlayFile.Text = "/nonexistent/tone.wav"
            phone.Form.BtnStartPlaying.PerformClick()
            Assert.True(Phone.WaitFor(Function() phone.MessageBoxes.Count = 1))
            Assert.Contains("can't be opened", phone.MessageBoxes(0))

            ' An 8-bit file at 8000 Hz is refused with a message box naming the needed format, and
            ' nothing starts playing.
            phone.Form.TbPlayFile.Text = WriteTone(0.5, 8000, 8)
            phone.Form.BtnStartPlaying.PerformClick()
            Assert.True(Phone.WaitFor(Function() phone.MessageBoxes.Count = 2))
            Assert.Contains("is not a 16-bit mono PCM WAV file", phone.MessageBoxes(1))
            Assert.False(phone.Sdk.IsPlaying)

            ' Once the SDK has a ringtone file, the same missing path no longer fails. Playback
            ' starts with the ringtone in its place.
            phone.Sdk.RingtoneFile = WriteTone(0.5)
            phone.Form.TbPlayFile.Text = "/nonexistent/tone.wav"
            phone.Form.BtnStartPlaying.PerformClick()
            Assert.Equal("Started playing file on line# 0", phone.Status)
            Assert.True(phone.Sdk.IsPlaying)

            phone.Form.TbRecordFile.Text = "/nonexistent/record.wav"
            ' A record path in a missing folder fails and raises a third message box.
            phone.Form.BtnStartRecording.PerformClick()
            Assert.True(Phone.WaitFor(Function() phone.MessageBoxes.Count = 3))
        End Using
    End Sub

    <Fact>
    Public Sub PlayedAudioGoesIntoTheCallAndReceivedAudioIsRecorded()
        Phone.SetAccount("alice", 15254)
        ' The test's UDP client is bound to 15410, the port the peer's SDP answer names.
        ' Everything the phone sends for this call arrives there.
        Using peer As New SipPeer(15354), rtp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 15410)), phone As New Phone()
            phone.Initialize()
            Dim phoneRtpPort As Integer = RtpPort(phone.ConnectCall(peer, 15410))

            phone.Form.TbPlayFile.Text = WriteTone(3)
            phone.Form.BtnStartPlaying.PerformClick()
            Assert.True(Phone.WaitFor(Function() phone.Form.PbMicrophoneEnergy.Value > 0))
            Dim sent As List(Of Byte()) = ReceivedPayloads(rtp)
            ' A 160-byte payload holding any byte besides &HD5 shows that the played file reached
            ' the call. The muted check below shows that a muted microphone sends only &HD5.
            Assert.Contains(sent, Function(payload) payload.Length = 160 AndAlso payload.Any(Function(b) b <> &HD5))

            phone.Form.CbMicrophoneMute.Checked = True
            Phone.WaitFor(Function() False, 200)
            ' Packets sent before mute took effect are drained and thrown away, so only the second
            ' 200 ms window is checked.
            ReceivedPayloads(rtp)
            Phone.WaitFor(Function() False, 200)
            Assert.All(ReceivedPayloads(rtp), Sub(payload) Assert.All(payload, Sub(b) Assert.Equal(&HD5, b)))
            Assert.Equal(0, phone.Form.PbMicrophoneEnergy.Value)

            Dim record As String = Path.GetTempFileName()
            phone.Form.TbRecordFile.Text = record
            phone.Form.BtnStartRecording.PerformClick()
            Assert.Equal("Started recording file on line# 0", phone.Status)
            ' 25 packets of 20 ms make 0.5 s, or 4000 samples at 8000 Hz. Recording is polled
            ' through the speaker bar while SendAudio pumps.
            SendAudio(rtp, phoneRtpPort, 25)
            Assert.True(Phone.WaitFor(Function() phone.Form.PbSpeakerEnergy.Value > 0))
            phone.Form.BtnStopRecording.PerformClick()
            Assert.Equal("Stopped recording file on line# 0", phone.Status)

            Dim wav As Byte() = File.ReadAllBytes(record)
            Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(wav, 0, 4))
            ' The recording is checked as a 16-bit mono WAV at 8000 Hz, with its data size equal
            ' to the file length minus the 44-byte header.
            Assert.Equal(1, BitConverter.ToInt16(wav, 22))
            Assert.Equal(8000, BitConverter.ToInt32(wav, 24))
            Assert.Equal(16, BitConverter.ToInt16(wav, 34))
            Assert.Equal(wav.Length - 44, BitConverter.ToInt32(wav, 40))
            Dim loud As Integer = Enumerable.Range(0, (wav.Length - 44) \ 2).Count(Function(i) Math.Abs(CInt(BitConverter.ToInt16(wav, 44 + 2 * i))) > 20000)
            ' Samples above 20000 in magnitude are counted. Of at most about 4000 received
            ' samples, 3000 to 4200 loud ones show that most of the sent audio was recorded.
            Assert.InRange(loud, 3000, 4200)

            ' Scroll raises the Scroll event that the form acts on. With the volume at 0, incoming
            ' audio leaves the speaker bar at 0.
            Phone.Scroll(phone.Form.TbSpeakerVolume, 0)
            SendAudio(rtp, phoneRtpPort, 25)
            Assert.Equal(0, phone.Form.PbSpeakerEnergy.Value)
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub RingtoneSoundsWhileAnIncomingCallRings()
        Phone.SetAccount("alice", 15256)
        ' Settings are set before Phone is constructed, so the main form already has them when it
        ' starts.
        Phone.Settings.PlayRingtone = True
        Phone.Settings.RingtoneFile = WriteTone(1)
        Using peer As New SipPeer(15356), phone As New Phone()
            phone.Initialize()
            Assert.Equal(0, phone.Form.PbSpeakerEnergy.Value)
            peer.Request("INVITE", 15256, "ring1", 1, body:=SipPeer.Sdp(15412, "8"))
            Assert.True(Phone.WaitFor(Function() phone.Form.PbSpeakerEnergy.Value > 0))
            phone.Form.BtnDial.PerformClick()
            ' Accepting the call stops the ringtone, so the speaker bar falls back to 0.
            Assert.True(Phone.WaitFor(Function() phone.Form.PbSpeakerEnergy.Value = 0))
        End Using
    End Sub

    <Fact>
    Public Sub ConferencedLinesAreHeardBesideTheCurrentOne()
        Phone.SetAccount("alice", 15258)
        Using peer1 As New SipPeer(15358), peer2 As New SipPeer(15359), rtp1 As New UdpClient(New IPEndPoint(IPAddress.Loopback, 15414)),
              rtp2 As New UdpClient(New IPEndPoint(IPAddress.Loopback, 15416)), phone As New Phone()
            phone.Initialize()
            Dim line0Port As Integer = RtpPort(phone.ConnectCall(peer1, 15414))
            phone.Form.LvIncomingCalls.Items(1).Selected = True
            phone.ConnectCall(peer2, 15416)
            ' Selecting row 1 before dialing places the second call there, and it becomes the
            ' SDK's current line.
            Assert.Equal(1, phone.Sdk.PhoneLine)

            SendAudio(rtp1, line0Port, 25)
            Assert.Equal(0, phone.Form.PbSpeakerEnergy.Value)

            phone.Form.LvIncomingCalls.Items(0).Checked = True
            phone.Form.LvIncomingCalls.Items(1).Checked = True
            ' Conferencing both lines leaves the current line at 1.
            Assert.Equal(1, phone.Sdk.PhoneLine)
            ReceivedPayloads(rtp1)
            ' Both UDP queues are drained so only packets caused by the next burst are checked.
            ReceivedPayloads(rtp2)
            SendAudio(rtp1, line0Port, 25)
            Assert.True(Phone.WaitFor(Function() phone.Form.PbSpeakerEnergy.Value > 0))
            Assert.Contains(ReceivedPayloads(rtp2), Function(payload) payload.Any(Function(b) b <> &HD5))
            Assert.All(ReceivedPayloads(rtp1), Sub(payload) Assert.All(payload, Sub(b) Assert.Equal(&HD5, b)))
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

End Class
