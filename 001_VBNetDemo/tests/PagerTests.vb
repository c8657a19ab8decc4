Imports VBNetDemo

Public Class PagerTests

    ''' <summary>
    ''' Lists the pager windows open at this moment, found through the application's open forms.
    ''' </summary>
    Private Shared Function Pagers() As List(Of PagerForm)
        Return Application.OpenForms.OfType(Of PagerForm).ToList()
    End Function

    <Fact>
    Public Sub PagerSendsAMessageAndOpensOnePerParty()
        Phone.SetAccount("alice", 15230)
        Using peer As New SipPeer(15330), phone As New Phone()
            phone.Initialize()
            phone.Form.TbSipUri.Text = "bob@127.0.0.1:15330"
            phone.Form.BtnPager.PerformClick()
            ' A second click for the same party reuses its pager instead of opening another. The
            ' window title is the URI's user part.
            phone.Form.BtnPager.PerformClick()
            Dim pager As PagerForm = Assert.Single(Pagers())
            Assert.Equal("bob", pager.Text)

            pager.TbMessage.Text = "hello"
            pager.BtnSend.PerformClick()
            ' The message box is disabled as soon as the MESSAGE is sent and stays so until the
            ' peer answers.
            Assert.False(pager.TbMessage.Enabled)
            Dim message As SipText = peer.WaitFor("MESSAGE")
            Assert.StartsWith("MESSAGE sip:bob@127.0.0.1:15330 SIP/2.0", message.FirstLine)
            Assert.Equal("text/plain", message.Header("Content-Type"))
            Assert.Equal("hello", message.Body)
            peer.Reply(message, 200, "OK")
            ' After the 200 the box is re-enabled and cleared. The sent text appears in the
            ' conversation under the local user ID.
            Assert.True(Phone.WaitFor(Function() pager.TbMessage.Enabled))
            Assert.Contains("alice: hello", pager.TbConversation.Text)
            Assert.Equal("", pager.TbMessage.Text)

            ' Closing a pager removes it from the main form's list, so the next click opens a new
            ' one.
            pager.Close()
            Assert.Empty(Pagers())
            phone.Form.BtnPager.PerformClick()
            Assert.NotSame(pager, Assert.Single(Pagers()))
            ' Shutdown closes every open pager.
            phone.Form.ShutdownToolStripMenuItem.PerformClick()
            Assert.Empty(Pagers())
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub IncomingMessagesOpenOrReuseThePagerOfTheirSender()
        Phone.SetAccount("alice", 15232)
        Using peer As New SipPeer(15332), phone As New Phone()
            phone.Initialize()
            ' An incoming MESSAGE is answered with 200 and opens a pager titled with the sender's
            ' user part.
            peer.Request("MESSAGE", 15232, "m1", 1, headers:="Content-Type: text/plain" & vbCrLf & "Subject: greeting" & vbCrLf, body:="hi")
            Assert.NotNull(peer.WaitFor("SIP/2.0 200"))
            Assert.True(Phone.WaitFor(Function() Pagers().Count = 1))
            Dim pager As PagerForm = Pagers()(0)
            Assert.Equal("peer", pager.Text)
            Assert.Contains("peer: hi", pager.TbConversation.Text)

            ' A second message from the same sender, though it has another Call-ID, goes into the
            ' same pager.
            peer.Request("MESSAGE", 15232, "m2", 1, headers:="Content-Type: text/plain" & vbCrLf, body:="again")
            Assert.True(Phone.WaitFor(Function() pager.TbConversation.Text.Contains("peer: again")))
            Assert.Single(Pagers())
        End Using
    End Sub

    <Fact>
    Public Sub PagerOfAConnectedLineWritesToItsRemotePartyAndAFailedSendKeepsTheText()
        Phone.SetAccount("alice", 15234)
        Using peer As New SipPeer(15334), phone As New Phone()
            phone.Initialize()
            ' With a call connected, the pager addresses that line's remote party and ignores the
            ' URI box.
            phone.ConnectCall(peer)
            phone.Form.TbSipUri.Text = "carol"

            phone.Form.BtnPager.PerformClick()
            Dim pager As PagerForm = Assert.Single(Pagers())
            Assert.Equal("bob", pager.Text)
            pager.TbMessage.Text = "are you there?"
            pager.BtnSend.PerformClick()
            ' A 404 re-enables the box but keeps the text for resending. It puts the reason and
            ' the target URI into the status and adds nothing to the conversation.
            peer.Reply(peer.WaitFor("MESSAGE"), 404, "Not Found")
            Assert.True(Phone.WaitFor(Function() pager.TbMessage.Enabled))
            Assert.Equal("Failed to send message: Not Found to " & peer.Uri("bob"), phone.Status)
            Assert.Equal("are you there?", pager.TbMessage.Text)
            Assert.DoesNotContain("are you there?", pager.TbConversation.Text)
        End Using
    End Sub

End Class
