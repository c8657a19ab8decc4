Imports selvorix.SipSdkLibrary
Imports VBNetDemo

Public Class StartAndSettingsTests

    <Fact>
    Public Sub StartWithoutAccountOpensTheAccountDialogFirst()
        ' Reset leaves no account, so starting the phone shows the account dialog; the callback
        ' handed to Phone fills that dialog and presses OK.
        Phone.Settings.Reset()
        Dim opened As Boolean = False
        Using phone As New Phone(Sub(dlg)
                                     opened = True
                                     dlg.TbLoginID.Text = "alice"
                                     dlg.TbSIPProxy.Text = "127.0.0.1"
                                     dlg.BtnOK.PerformClick()
                                 End Sub)
            Assert.True(opened)
            Assert.Equal("alice", Phone.Settings.LoginID)
            ' After the dialog the phone is still not initialized: Dial is disabled and Initialize
            ' is offered.
            Assert.False(phone.Form.BtnDial.Enabled)
            Assert.True(phone.Form.InitializeToolStripMenuItem.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub InitializeFillsTheWindowAndShutdownEmptiesIt()
        Phone.SetAccount("alice", 15160)
        Phone.Settings.SIPProxy = "127.0.0.1:15360"
        ' The registrar socket is there to receive the REGISTER sent after the second Initialize.
        Using registrar As New SipPeer(15360), phone As New Phone()
            phone.Initialize()
            Assert.Equal("Initialized", phone.Status)
            ' Initialize builds eight call lines, each shown as Free.
            Assert.Equal(8, phone.Form.LvIncomingCalls.Items.Count)
            For lineNo As Integer = 0 To 7
                Assert.Equal("Free", phone.LineText(lineNo, phone.Form.ChStatus))
            Next
            ' Both codecs are listed and selected, and the null audio devices are chosen.
            Assert.Equal({"PCMU", "PCMA"}, phone.Form.LbCodecs.Items.Cast(Of String).ToArray())
            Assert.Equal(2, phone.Form.LbCodecs.SelectedIndices.Count)
            Assert.Equal("Null Output", phone.Form.CbSpeakerDevice.SelectedItem)
            Assert.Equal("Null Input", phone.Form.CbMicrophoneDevice.SelectedItem)
            ' The volume trackbars start at the engine's current volumes.
            Assert.Equal(phone.Sdk.SpeakerVolume, phone.Form.TbSpeakerVolume.Value)
            Assert.Equal(phone.Sdk.MicrophoneVolume, phone.Form.TbMicrophoneVolume.Value)
            Assert.Equal("Dial", phone.Form.BtnDial.Text)

            ' Shutdown empties the lists and resets the saved speaker device to 0.
            phone.Form.ShutdownToolStripMenuItem.PerformClick()
            Assert.Equal("Not initialized", phone.Status)
            Assert.Empty(phone.Form.LvIncomingCalls.Items)
            Assert.Empty(phone.Form.LbCodecs.Items)
            Assert.Empty(phone.Form.CbSpeakerDevice.Items)
            Assert.Equal(0, Phone.Settings.SpeakerDevice)

            phone.Initialize()
            Assert.Equal("Initialized", phone.Status)
            Assert.True(phone.Sdk.IsInitialized)
            ' Each message is logged once after the second start too.
            phone.Form.RegisterToolStripMenuItem.PerformClick()
            Assert.NotNull(registrar.WaitFor("REGISTER"))
            ' The condition is never true, so this only pumps messages for 300 ms, letting any
            ' duplicate log lines arrive before they are counted.
            Phone.WaitFor(Function() False, 300)
            ' Counts REGISTER request lines in the SIP log; exactly one means the request was
            ' logged once, not once per start.
            Assert.Single(Text.RegularExpressions.Regex.Matches(phone.Form.TbSipLog.Text, "REGISTER sip:"))
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub AccountDialogSavesSettingsAndManagesAccountsWhileInitialized()
        Phone.SetAccount("alice", 15162)
        Using phone As New Phone()
            phone.Initialize()
            ' OnDialog arms a handler for the next AccountSettingsForm shown, so it must be set
            ' before the menu click that opens the dialog.
            phone.OnDialog(Of AccountSettingsForm)(
                Sub(dlg)
                    dlg.TbUserID.Text = "bob"
                    dlg.TbPassword.Text = "pw"
                    dlg.TbDisplayName.Text = "Bob"
                    ' Adds bob and then carol as extra accounts, removes the current one, then
                    ' makes account 0 active again before pressing OK.
                    dlg.BtnAddNewSipAccount.PerformClick()
                    dlg.TbUserID.Text = "carol"
                    dlg.BtnAddNewSipAccount.PerformClick()
                    dlg.BtnRemoveCurrentSipAccount.PerformClick()
                    dlg.NudActiveSipAccount.Value = 0
                    dlg.BtnOK.PerformClick()
                End Sub)
            phone.Form.SIPAccountToolStripMenuItem.PerformClick()

            ' Two accounts remain: account 0 keeps alice, and switching the engine to account 1
            ' shows an empty UserID.
            Assert.Equal(2, phone.Sdk.SipAccountCount)
            Assert.Equal(0, phone.Sdk.ActiveSipAccount)
            Assert.Equal("alice", Phone.Settings.UserID)
            Assert.Equal("alice", phone.Sdk.UserID)
            phone.Sdk.ActiveSipAccount = 1
            Assert.Equal("", phone.Sdk.UserID)
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub AccountDialogValuesReachTheEngineAndOutliveTheProgram()
        Phone.SetAccount("alice", 15164)
        Using phone As New Phone()
            phone.Initialize()
            phone.OnDialog(Of AccountSettingsForm)(
                Sub(dlg)
                    dlg.TbUserID.Text = "bob"
                    dlg.TbPassword.Text = "pw"
                    dlg.TbRealm.Text = "example"
                    dlg.TbRegisterExpiration.Text = "600"
                    dlg.BtnOK.PerformClick()
                End Sub)
            phone.Form.SIPAccountToolStripMenuItem.PerformClick()

            Assert.Equal("bob", phone.Sdk.UserID)
            Assert.Equal("pw", phone.Sdk.Password)
            Assert.Equal("example", phone.Sdk.Realm)
            ' Save then Reload reads the values back from storage, so the asserts prove they were
            ' persisted and not just held in memory; RegisterExpiration comes back as the string
            ' 600.
            Phone.Settings.Save()
            Phone.Settings.Reload()
            Assert.Equal("bob", Phone.Settings.UserID)
            Assert.Equal("example", Phone.Settings.Realm)
            Assert.Equal("600", Phone.Settings.RegisterExpiration)
        End Using
    End Sub

    <Fact>
    Public Sub AudioAndPhoneSettingsReachTheEngine()
        Phone.SetAccount("alice", 15166)
        Using phone As New Phone()
            phone.Initialize()
            phone.OnDialog(Of AudioSettingsForm)(
                Sub(dlg)
                    ' AEC, AGC and an echo tail of 128 must reach both the engine and the saved
                    ' settings.
                    dlg.ChkAEC.Checked = True
                    dlg.ChkAGC.Checked = True
                    dlg.NudEchoTail.Value = 128
                    dlg.BtnOk.PerformClick()
                End Sub)
            phone.Form.AudioToolStripMenuItem.PerformClick()
            Assert.True(phone.Sdk.AEC)
            Assert.True(phone.Sdk.AGC)
            Assert.Equal(128, phone.Sdk.EchoTail)
            Assert.Equal(128, Phone.Settings.EchoTail)

            phone.OnDialog(Of PhoneSettingsForm)(
                Sub(dlg)
                    dlg.ChkDND.Checked = True
                    dlg.TbForwardURI.Text = "carol"
                    dlg.BtnOk.PerformClick()
                End Sub)
            phone.Form.PhoneToolStripMenuItem.PerformClick()
            Assert.True(phone.Sdk.DndEnabled)
            Assert.Equal("carol@127.0.0.1", phone.Sdk.ForwardURI)
            Assert.True(Phone.Settings.DND)
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub CodecListMovesAndSelectsCodecsInTheEngine()
        Phone.SetAccount("alice", 15168)
        Using phone As New Phone()
            phone.Initialize()
            Dim codecs As ListBox = phone.Form.LbCodecs

            ' The list allows several selections and starts with both codecs selected. In that
            ' mode setting SelectedIndex adds to the selection, so the list is cleared first to
            ' leave only PCMA selected.
            codecs.ClearSelected()
            codecs.SelectedIndex = 1
            Assert.Equal(1, codecs.SelectedIndices.Count)
            ' Moving PCMA up reorders both the list and the engine's codec order in the same way.
            phone.Form.BtnAudioCodecUp.PerformClick()
            Assert.Equal({"PCMA", "PCMU"}, codecs.Items.Cast(Of String).ToArray())
            Assert.Equal(codecs.Items.Count, phone.Sdk.VoiceCodecCount)
            Assert.Equal("PCMA", phone.Sdk.GetVoiceCodecName(0))
            Assert.Equal("PCMU", phone.Sdk.GetVoiceCodecName(1))

            codecs.ClearSelected()
            codecs.SelectedIndex = 0
            ' Moving PCMU down from the top restores the starting order.
            phone.Form.BtnAudioCodecDown.PerformClick()
            Assert.Equal({"PCMU", "PCMA"}, codecs.Items.Cast(Of String).ToArray())
            Assert.Equal("PCMU", phone.Sdk.GetVoiceCodecName(0))

            phone.Form.BtnDeselectAllVoiceCodecs.PerformClick()
            Assert.Empty(codecs.SelectedIndices)
            phone.Form.BtnSelectAllVoiceCodecs.PerformClick()
            Assert.Equal(2, codecs.SelectedIndices.Count)
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub VolumeMuteAndDeviceReachTheEngine()
        Phone.SetAccount("alice", 15170)
        Using phone As New Phone()
            phone.Initialize()
            ' Volumes go through Phone.Scroll, while mute and device changes go through the
            ' controls' own properties, and each must reach the engine without a message box.
            Phone.Scroll(phone.Form.TbSpeakerVolume, 80)
            Phone.Scroll(phone.Form.TbMicrophoneVolume, 20)
            phone.Form.CbSpeakerMute.Checked = True
            phone.Form.CbMicrophoneMute.Checked = True
            ' Index 0 of the speaker list is Null Output, which the engine then reports as its
            ' output device.
            phone.Form.CbSpeakerDevice.SelectedIndex = 0
            phone.Form.CbMicrophoneDevice.SelectedIndex = 0

            Assert.Equal(80, phone.Sdk.SpeakerVolume)
            Assert.Equal(20, phone.Sdk.MicrophoneVolume)
            Assert.True(phone.Sdk.SpeakerMuted)
            Assert.True(phone.Sdk.MicrophoneMuted)
            Assert.Equal("Null Output", phone.Sdk.OutputDeviceName)
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

End Class
