Imports selvorix.SipSdkLibrary
Imports VBNetDemo

Public Class CallTests

    ''' <summary>
    ''' Reads a line's status cell. LineText indexes the row's SubItems by the column's
    ''' DisplayIndex, so this stays correct as long as the status column's display position matches
    ''' its sub-item position.
    ''' </summary>
    Private Shared Function Status(ByVal phone As Phone, ByVal lineNo As Integer) As String
        Return phone.LineText(lineNo, phone.Form.ChStatus)
    End Function

    <Fact>
    Public Sub OutgoingCallRingsConnectsAndHangsUp()
        ' Each test gives its account its own listen port and its peers their own ports. Sockets
        ' from one test then cannot collide with the next one's, and SetAccount resets the saved
        ' settings first.
        Phone.SetAccount("alice", 15210)
        Using peer As New SipPeer(15310), phone As New Phone()
            phone.Initialize()
            phone.Form.TbSipUri.Text = peer.Uri("bob")
            phone.Form.BtnDial.PerformClick()
            ' The status reads Dialing... right after the click, before any SIP traffic arrives,
            ' so the dial path sets it synchronously.
            Assert.Equal("Dialing...", Status(phone, 0))
            Dim invite As SipText = peer.WaitFor("INVITE")
            Assert.StartsWith("INVITE sip:bob@127.0.0.1:15310 SIP/2.0", invite.FirstLine)
            ' The phone's offer lists payload types 0 and 8 on RTP port 30000. Tests below that
            ' offer only other types rely on this list.
            Assert.Contains("m=audio 30000 RTP/AVP 0 8", invite.Body)
            peer.Reply(invite, 180, "Ringing")
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Alerting..."))
            ' While the call is only alerting, the hang-up button reads Cancel. Clicking it at
            ' this stage sends CANCEL, as the next test shows.
            Assert.Equal("Cancel", phone.Form.BtnHangup.Text)
            ' The answer orders the payload types as 8 then 0. The line's codec column must then
            ' show PCMA, the name for type 8, and not PCMU.
            peer.Reply(invite, 200, "OK", "", SipPeer.Sdp(15400, "8 0"))
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Connected" AndAlso phone.LineText(0, phone.Form.ChCodec) = "PCMA"))
            Assert.NotNull(peer.WaitFor("ACK"))
            Assert.Equal("Hang Up", phone.Form.BtnHangup.Text)

            phone.Form.BtnHangup.PerformClick()
            Assert.NotNull(peer.WaitFor("BYE"))
            ' A finished call reports its final status as "Disconnected: code: reason", and the
            ' codec column is emptied. Both are polled because the BYE's response arrives
            ' asynchronously.
            Assert.True(Phone.WaitFor(Function() phone.Status = "Disconnected: 200: OK" AndAlso phone.LineText(0, phone.Form.ChCodec) = ""))
            Assert.Equal("Free", Status(phone, 0))
            ' The SIP log shows both directions of the traffic, tagged with the peer's address and
            ' port.
            Assert.Contains("Request sent to 127.0.0.1:15310", phone.Form.TbSipLog.Text)
            Assert.Contains("Received response from 127.0.0.1:15310", phone.Form.TbSipLog.Text)
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub OutgoingCallIsCancelledRefusedOrRedirected()
        Phone.SetAccount("alice", 15212)
        Using peer As New SipPeer(15312), other As New SipPeer(15313), phone As New Phone()
            phone.Initialize()
            phone.Form.TbSipUri.Text = peer.Uri("bob")
            phone.Form.BtnDial.PerformClick()
            ' The test waits for Alerting... before cancelling. A click made before the 180 is
            ' handled could take a different path from a CANCEL.
            peer.Reply(peer.WaitFor("INVITE"), 180, "Ringing")
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Alerting..."))
            phone.Form.BtnHangup.PerformClick()
            Assert.NotNull(peer.WaitFor("CANCEL"))
            ' The 487 status comes from the INVITE's own final response after the CANCEL, which is
            ' why the test waits for it instead of a CANCEL response.
            Assert.True(Phone.WaitFor(Function() phone.Status = "Disconnected: 487: Request Terminated"))

            phone.Form.BtnDial.PerformClick()
            peer.Reply(peer.WaitFor("INVITE"), 486, "Busy Here")
            Assert.True(Phone.WaitFor(Function() phone.Status = "Disconnected: 486: Busy Here"))
            ' After a final error response such as 486, the phone must still ACK the INVITE.
            Assert.NotNull(peer.WaitFor("ACK"))

            phone.Form.BtnDial.PerformClick()
            ' The 302's Contact header points at the second peer. The phone follows it with a
            ' fresh INVITE there, and the status reflects that target's answer, 603, not the 302.
            peer.Reply(peer.WaitFor("INVITE"), 302, "Moved Temporarily", "Contact: <" & other.Uri("carol") & ">" & vbCrLf)
            Dim redirected As SipText = other.WaitFor("INVITE")
            Assert.StartsWith("INVITE sip:carol@127.0.0.1:15313 SIP/2.0", redirected.FirstLine)
            other.Reply(redirected, 603, "Decline")
            Assert.True(Phone.WaitFor(Function() phone.Status = "Disconnected: 603: Decline"))
            Assert.Equal("Free", Status(phone, 0))
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub IncomingCallIsAcceptedAndEndedByTheOtherSide()
        Phone.SetAccount("alice", 15214)
        Using peer As New SipPeer(15314), phone As New Phone()
            phone.Initialize()
            ' The peer calls in with Call-ID in1 and CSeq 1, offering only payload type 8. The
            ' phone rings back with a 180 on its own, with no click needed.
            peer.Request("INVITE", 15214, "in1", 1, body:=SipPeer.Sdp(15402, "8"))
            Assert.NotNull(peer.WaitFor("SIP/2.0 180"))
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Incoming call"))
            ' The remote URI column shows the caller's URI, the one SipPeer builds for the user
            ' part "peer".
            Assert.Equal(peer.Uri("peer"), phone.LineText(0, phone.Form.ChRemoteURI))
            ' While a call rings in, the dial button reads Accept, so the same button answers
            ' instead of dialing.
            Assert.Equal("Accept", phone.Form.BtnDial.Text)

            phone.Form.BtnDial.PerformClick()
            Dim ok As SipText = peer.WaitFor("SIP/2.0 200")
            ' Only type 8 was offered, so the 200 OK may answer with type 8 alone, and the codec
            ' column shows PCMA.
            Assert.Contains("RTP/AVP 8", ok.Body)
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Connected" AndAlso phone.LineText(0, phone.Form.ChCodec) = "PCMA"))

            ' The BYE must carry the To tag from the phone's 200 OK to match the dialog. Its CSeq
            ' of 2 is higher than the INVITE's 1.
            Dim tag As String = ok.Tag("To")
            peer.Request("BYE", 15214, "in1", 2, tag)
            Assert.NotNull(peer.WaitFor("SIP/2.0 200"))
            Assert.True(Phone.WaitFor(Function() phone.Status = "Disconnected: 200: OK"))
            Assert.Equal("Free", Status(phone, 0))
            ' Both the list row and the SDK's own call state return to Free, so the form and the
            ' SDK agree.
            Assert.Equal(SipSdkDll.ECallState.SIPSDK_CallState_Free, phone.Sdk.GetCallState(0))
        End Using
    End Sub

    <Fact>
    Public Sub IncomingCallIsDeclinedCancelledBusyOrForwarded()
        Phone.SetAccount("alice", 15216)
        Using peer As New SipPeer(15316), phone As New Phone()
            phone.Initialize()
            peer.Request("INVITE", 15216, "in2", 1, body:=SipPeer.Sdp(15402))
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Incoming call"))
            ' Hang Up on a ringing incoming call declines it with 603 and does not wait for a
            ' CANCEL.
            phone.Form.BtnHangup.PerformClick()
            Assert.NotNull(peer.WaitFor("SIP/2.0 603"))

            peer.Request("INVITE", 15216, "in3", 1, body:=SipPeer.Sdp(15402))
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Incoming call"))
            ' The CANCEL reuses Call-ID in3 and CSeq 1 of the INVITE it cancels. The phone answers
            ' that INVITE with 487 and reports it like an outgoing cancel.
            peer.Request("CANCEL", 15216, "in3", 1)
            Assert.NotNull(peer.WaitFor("SIP/2.0 487"))
            Assert.True(Phone.WaitFor(Function() phone.Status = "Disconnected: 487: Request Terminated"))

            ' Type 18 is the only type offered, and it is not in the phone's own list of 0 and 8,
            ' so the call is refused with 488 before ringing.
            peer.Request("INVITE", 15216, "in4", 1, body:=SipPeer.Sdp(15402, "18"))
            Assert.NotNull(peer.WaitFor("SIP/2.0 488"))

            ' The handler is registered before the menu click that opens the modal settings
            ' dialog. Phone's timer then finds the dialog inside its modal loop, runs the handler
            ' once and removes it.
            phone.OnDialog(Of PhoneSettingsForm)(Sub(dlg)
                                                     dlg.ChkDND.Checked = True
                                                     dlg.BtnOk.PerformClick()
                                                 End Sub)
            phone.Form.PhoneToolStripMenuItem.PerformClick()
            peer.Request("INVITE", 15216, "in5", 1, body:=SipPeer.Sdp(15402))
            ' With do-not-disturb on, a new call is refused with 486 Busy Here and never rings.
            Assert.NotNull(peer.WaitFor("SIP/2.0 486"))

            phone.OnDialog(Of PhoneSettingsForm)(Sub(dlg)
                                                     dlg.ChkDND.Checked = False
                                                     ' Turning DND off and setting a forward URI makes
                                                     ' every incoming call get a 302. Its Contact is the
                                                     ' forward URI with sip: added and wrapped in angle
                                                     ' brackets.
                                                     dlg.TbForwardURI.Text = "carol@127.0.0.1:15399"
                                                     dlg.BtnOk.PerformClick()
                                                 End Sub)
            phone.Form.PhoneToolStripMenuItem.PerformClick()
            peer.Request("INVITE", 15216, "in6", 1, body:=SipPeer.Sdp(15402))
            Dim moved As SipText = peer.WaitFor("SIP/2.0 302")
            Assert.Equal("<sip:carol@127.0.0.1:15399>", moved.Header("Contact"))
            Assert.Equal("Free", Status(phone, 0))
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub HoldUnholdAndRemoteHold()
        Phone.SetAccount("alice", 15218)
        Using peer As New SipPeer(15318), phone As New Phone()
            phone.Initialize()
            Dim invite As SipText = phone.ConnectCall(peer)

            ' Hold sends a re-INVITE in the same dialog whose SDP says sendonly. Only after the
            ' peer's recvonly answer does the line show Local Hold and the button flip to Un Hold.
            phone.Form.BtnHold.PerformClick()
            Dim hold As SipText = peer.WaitFor("INVITE")
            Assert.Contains("a=sendonly", hold.Body)
            peer.Reply(hold, 200, "OK", "", SipPeer.Sdp(15400, "8", "recvonly"))
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Local Hold"))
            Assert.Equal("Un Hold", phone.Form.BtnHold.Text)

            phone.Form.BtnHold.PerformClick()
            Dim unhold As SipText = peer.WaitFor("INVITE")
            ' Un-hold restores sendrecv. The line goes back to Connected only once that re-INVITE
            ' is answered.
            Assert.Contains("a=sendrecv", unhold.Body)
            peer.Reply(unhold, 200, "OK", "", SipPeer.Sdp(15400, "8"))
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Connected"))

            ' The phone's From tag serves as the dialog tag in the peer's own requests. With the
            ' original Call-ID and CSeq 5, above the peer's earlier CSeq, the peer's sendonly
            ' re-INVITE is matched to the existing call.
            Dim tag As String = invite.Tag("From")
            peer.Request("INVITE", 15218, invite.Header("Call-ID"), 5, tag, body:=SipPeer.Sdp(15400, "8", "sendonly"))
            ' The phone answers a remote hold with recvonly and shows Remote Hold, and the SDK
            ' state agrees.
            Assert.Contains("a=recvonly", peer.WaitFor("SIP/2.0 200").Body)
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Remote Hold"))
            Assert.Equal(SipSdkDll.ECallState.SIPSDK_CallState_RemoteHeld, phone.Sdk.GetCallState(0))

            ' Shutdown with a call up ends it with a BYE and leaves the status at Not initialized.
            phone.Form.ShutdownToolStripMenuItem.PerformClick()
            Assert.NotNull(peer.WaitFor("BYE"))
            Assert.Equal("Not initialized", phone.Status)
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub KeypadSendsAndDetectsDtmf()
        Phone.SetAccount("alice", 15220)
        Using peer As New SipPeer(15320), phone As New Phone()
            phone.Initialize()
            Dim invite As SipText = phone.ConnectCall(peer)

            ' A keypad press sends the digit as an INFO with an application/dtmf-relay body that
            ' starts with Signal=.
            phone.Form.Btn5.PerformClick()
            Dim info As SipText = peer.WaitFor("INFO")
            Assert.Equal("application/dtmf-relay", info.Header("Content-Type"))
            Assert.StartsWith("Signal=5", info.Body)
            phone.Form.BtnStar.PerformClick()
            Assert.StartsWith("Signal=*", peer.WaitFor("INFO").Body)

            Dim tag As String = invite.Tag("From")
            ' Each received signal maps to the event number the phone reports: 5→5, *→10, #→11,
            ' D→15, and ! →16.
            Dim codes As New Dictionary(Of String, Integer) From {{"5", 5}, {"*", 10}, {"#", 11}, {"D", 15}, {"!", 16}}
            ' The CSeq starts at 10 and is raised before each send, so the five INFOs use 11
            ' through 15. These stay above every CSeq the peer used earlier in the dialog.
            Dim cseq As Integer = 10
            For Each signal As KeyValuePair(Of String, Integer) In codes
                cseq += 1
                peer.Request("INFO", 15220, invite.Header("Call-ID"), cseq, tag, "Content-Type: application/dtmf-relay" & vbCrLf, "Signal=" & signal.Key & vbCrLf & "Duration=160" & vbCrLf)
                Assert.True(Phone.WaitFor(Function() phone.Status = "DTMF detected " & signal.Value & " on line# 0"))
            Next
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub TransferToAUriEndsTheCall()
        Phone.SetAccount("alice", 15222)
        Using peer As New SipPeer(15322), phone As New Phone()
            phone.Initialize()
            phone.ConnectCall(peer)
            phone.Form.TbSipUri.Text = "carol@127.0.0.1:15399"
            ' A non-empty URI box makes Transfer send a REFER whose Refer-To is that URI in sip:
            ' form.
            phone.Form.BtnTransfer.PerformClick()
            Dim refer As SipText = peer.WaitFor("REFER")
            Assert.Equal("<sip:carol@127.0.0.1:15399>", refer.Header("Refer-To"))
            peer.Reply(refer, 202, "Accepted")
            ' After the 202, the phone ends its own leg with a BYE.
            Assert.NotNull(peer.WaitFor("BYE"))
            Assert.True(Phone.WaitFor(Function() Status(phone, 0) = "Free"))
            ' StatusHistory is checked because the success message may be overwritten by later
            ' status text before the line turns Free.
            Assert.Contains("Call transfer succeeded on line# 0", phone.StatusHistory)
        End Using
    End Sub

    <Fact>
    Public Sub ReferReceivedCallsTheTransferTarget()
        Phone.SetAccount("alice", 15224)
        Using peer As New SipPeer(15324), target As New SipPeer(15325), phone As New Phone()
            phone.Initialize()
            Dim invite As SipText = phone.ConnectCall(peer)
            Dim tag As String = invite.Tag("From")
            ' The peer asks the phone to transfer by sending a REFER in the dialog. It uses CSeq 7
            ' and a Refer-To pointing at the second peer.
            peer.Request("REFER", 15224, invite.Header("Call-ID"), 7, tag, "Refer-To: <" & target.Uri("carol") & ">" & vbCrLf)
            Assert.NotNull(peer.WaitFor("SIP/2.0 202"))
            Dim transferred As SipText = target.WaitFor("INVITE")
            Assert.StartsWith("INVITE sip:carol@127.0.0.1:15325 SIP/2.0", transferred.FirstLine)
            target.Reply(transferred, 200, "OK", "", SipPeer.Sdp(15404, "0"))
            Assert.True(Phone.WaitFor(Function() Status(phone, 1) = "Connected" AndAlso phone.LineText(1, phone.Form.ChCodec) = "PCMU"))
        End Using
    End Sub

    <Fact>
    Public Sub TransferWithoutUriMovesTheCallToAFreeLine()
        Phone.SetAccount("alice", 15226)
        Using peer As New SipPeer(15326), phone As New Phone()
            phone.Initialize()
            phone.ConnectCall(peer)
            ' A second call on line 1 joins the conference by its box, which makes line 1 the SDK's
            ' current line while row 0 stays selected.
            phone.Form.LvIncomingCalls.Items(1).Selected = True
            phone.ConnectCall(peer, 15402)
            phone.Form.LvIncomingCalls.Items(0).Selected = True
            phone.Form.LvIncomingCalls.Items(1).Checked = True
            ' An empty URI makes Transfer ask for a line through SelectLineForm instead of sending
            ' a REFER. The handler picks row 2, the first free line.
            phone.Form.TbSipUri.Text = ""
            phone.OnDialog(Of SelectLineForm)(Sub(dlg)
                                                  dlg.LvCallList.SelectedIndices.Clear()
                                                  dlg.LvCallList.SelectedIndices.Add(2)
                                                  dlg.BtnTransfer.PerformClick()
                                              End Sub)
            phone.Form.BtnTransfer.PerformClick()
            Assert.True(Phone.WaitFor(Function() phone.Status = "Call transfer succeeded on line# 2"))
            Assert.Equal(SipSdkDll.ECallState.SIPSDK_CallState_Connected, phone.Sdk.GetCallState(2))
            Assert.Equal(SipSdkDll.ECallState.SIPSDK_CallState_Free, phone.Sdk.GetCallState(0))
            Assert.Equal(SipSdkDll.ECallState.SIPSDK_CallState_Conferenced, phone.Sdk.GetCallState(1))
            Assert.Equal(2, phone.Sdk.PhoneLine)
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub ConferenceBoxJoinsAndLeavesOnlyConnectedLines()
        Phone.SetAccount("alice", 15228)
        Using peer As New SipPeer(15328), phone As New Phone()
            phone.Initialize()
            phone.ConnectCall(peer)
            ' Checking a connected line's box puts it in the conference, and unchecking returns it
            ' to Connected. Both take effect synchronously inside the check event.
            phone.Form.LvIncomingCalls.Items(0).Checked = True
            Assert.Equal(SipSdkDll.ECallState.SIPSDK_CallState_Conferenced, phone.Sdk.GetCallState(0))
            phone.Form.LvIncomingCalls.Items(0).Checked = False
            Assert.Equal(SipSdkDll.ECallState.SIPSDK_CallState_Connected, phone.Sdk.GetCallState(0))
            ' Checking a free line's box is undone at once, so the row stays unchecked and the
            ' line stays Free.
            phone.Form.LvIncomingCalls.Items(1).Checked = True
            Assert.False(phone.Form.LvIncomingCalls.Items(1).Checked)
            Assert.Equal(SipSdkDll.ECallState.SIPSDK_CallState_Free, phone.Sdk.GetCallState(1))
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

End Class
