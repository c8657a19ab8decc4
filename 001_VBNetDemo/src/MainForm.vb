' Drives a Windows Forms softphone built around a single SDK wrapper object. Menu handlers
' initialize, register and shut it down; buttons and list controls turn user actions into calls on
' it; private event handlers turn its callbacks back into row text, status-bar text and button
' states. The call list holds one row per phone line, and a row's index is the line number that
' SetLineStatus, UpdateCodecColumn and the event handlers use. The SDK's current line (PhoneLine)
' is kept in step with the list selection, and UpdateCallButtons then re-labels Dial, Hangup and
' Hold, whose captions the click handlers read back to choose an action. Pager windows are cached
' per address-of-record in PagerForms, so incoming messages, send results and the Pager button all
' reach the same window.
Imports selvorix.SipSdkLibrary

Public Class MainForm

    ''' <summary>
    ''' One pager window per remote address-of-record, keyed by URLGetAOR of its URI. ShowPagerForm
    ''' adds entries, RemovePagerForm removes them, and Shutdown closes windows until the dictionary
    ''' is empty.
    ''' </summary>
    Private PagerForms As New Dictionary(Of String, PagerForm)
    ''' <summary>
    ''' Created in MainForm_Load and used by nearly every member. SipSdkDllWrapper.IsUsable on it
    ''' decides whether the phone counts as initialized.
    ''' </summary>
    Private SipSdk As SipSdkDllWrapper
    ''' <summary>
    ''' Set once the first Initialize has attached the SDK event handlers, so a later Initialize
    ''' does not attach them a second time.
    ''' </summary>
    Private HandlersAdded As Boolean


#Region "General"

    ''' <summary>
    ''' Shows the exception message, a blank line, then the SDK's LastError text, so a failure
    ''' thrown by the wrapper appears together with whatever error the SDK recorded. Every Try block
    ''' in the form reports through here.
    ''' </summary>
    Friend Sub ReportError(ByVal ex As Exception)

        Dim szSdkError As String = SipSdk.LastError
        Dim szError As String = ex.Message & vbCrLf & vbCrLf & szSdkError
        MsgBox(szError)

    End Sub

    ''' <summary>
    ''' Overload for messages not tied to a call. It blanks the remote and local URI panels so
    ''' addresses from an earlier call event are not left beside the new text.
    ''' </summary>
    Public Sub SetStatus(ByVal message As String)

        TsslStatus.Text = message
        TsslRemoteURI.Text = String.Empty
        TsslLocalURI.Text = String.Empty

    End Sub

    ''' <summary>
    ''' Overload used by call events. The local URI panel shows the URI followed by a space and its
    ''' account index from GetSipAccountIndex; for example, local URI L with index 2 shows as "L 2".
    ''' </summary>
    Public Sub SetStatus(ByVal message As String, ByVal remoteURI As String, ByVal localURI As String)

        Dim accountIndex As Integer = SipSdk.GetSipAccountIndex(localURI)

        TsslStatus.Text = message
        TsslRemoteURI.Text = remoteURI
        TsslLocalURI.Text = localURI & " " & accountIndex.ToString

    End Sub

    ''' <summary>
    ''' Removes the cache entry for a pager window. The key is rebuilt from the Tag, which
    ''' ShowPagerForm set to the URI the window was stored under, so the key still matches if the
    ''' text box's Text has been edited since.
    ''' </summary>
    Friend Sub RemovePagerForm(ByVal pagerForm As PagerForm)

        Dim sDestinationURI As String = pagerForm.TbDestinationURI.Tag
        Dim sRemoteAOR As String = SipSdk.URLGetAOR(sDestinationURI)
        PagerForms.Remove(sRemoteAOR)

    End Sub

    ''' <summary>
    ''' Completes a bare user part with the configured proxy domain: "1001" becomes "1001@" followed
    ''' by My.Settings.SIPProxy. An empty string, or one that already contains "@", is returned
    ''' unchanged.
    ''' </summary>
    Friend Shared Function FormatSipUri(ByVal SipUri As String) As String

        If Not String.IsNullOrEmpty(SipUri) And Not SipUri.Contains("@") Then
            SipUri = SipUri & "@" & My.Settings.SIPProxy
        End If
        Return SipUri

    End Function

    ''' <summary>
    ''' Pushes the identity settings (user ID, display name, registration proxy) into a running SDK
    ''' after the account dialog is accepted. When the SDK is not usable nothing is sent, because
    ''' Initialize copies the same settings itself.
    ''' </summary>
    Friend Sub UpdateFromHeader()
        Dim bInitialized As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)

        If bInitialized Then
            SipSdk.UserID = My.Settings.UserID
            SipSdk.DisplayName = My.Settings.DisplayName
            SipSdk.RegistrationProxy = My.Settings.SIPProxy
        End If

    End Sub

    ''' <summary>
    ''' Finds or creates the pager window for a remote URI and brings it into view. Windows are
    ''' keyed by address-of-record, so two URIs with the same AOR share one window. The window's
    ''' title, Tag and destination text are refreshed from the latest URI on every call.
    ''' </summary>
    Private Function ShowPagerForm(ByVal IsOffline As Boolean, ByVal RemoteURI As String) As PagerForm

        Dim RemoteAOR As String = SipSdk.URLGetAOR(RemoteURI)

        Dim Pager As PagerForm
        If PagerForms.ContainsKey(RemoteAOR) Then
            Pager = PagerForms(RemoteAOR)
        Else
            Pager = New PagerForm(Me, SipSdk)
            PagerForms.Add(RemoteAOR, Pager)
        End If

        Dim UserName As String = SipSdk.URLGetUserName(RemoteURI)
        Pager.Text = UserName
        Pager.TbDestinationURI.Tag = RemoteURI
        Pager.TbDestinationURI.Text = RemoteURI

        ' A cached window that is already visible is only raised; a new or hidden one is shown.
        If Not Pager.Visible Then
            Pager.Show()
        Else
            Pager.BringToFront()
        End If

        Return Pager

    End Function

    ''' <summary>
    ''' Reads the dial box and completes it with FormatSipUri. Dial, Transfer and Pager all take
    ''' their target from here.
    ''' </summary>
    Private Function GetSipUri() As String

        Dim SipUri As String = TbSipUri.Text
        Return FormatSipUri(SipUri)

    End Function

    ''' <summary>
    ''' Returns the first selected row, which is also the line number, or -1 when nothing is
    ''' selected. UpdateCallButtons treats -1 as "disable all call buttons".
    ''' </summary>
    Private Function GetSelectedLine() As Integer

        Dim lineNo As Integer = -1
        If LvIncomingCalls.SelectedIndices.Count > 0 Then
            lineNo = LvIncomingCalls.SelectedIndices(0)
        End If
        Return lineNo

    End Function

    ''' <summary>
    ''' Appends one entry per SIP message: the time, the direction label, host:port, a line break
    ''' and the raw message. For example, header "Request sent to", host H and port 5060 give
    ''' "&lt;time&gt; Request sent to H:5060" followed by the message. The caret is moved to the end
    ''' and scrolled into view so the newest entry stays visible.
    ''' </summary>
    Public Sub AddSipLog(ByVal header As String, ByVal sipMessage As String, ByVal remoteAddress As String, ByVal remotePort As Integer)

        Dim message As String = String.Format("{0} {1} {2}:{3}{4}{5}", Date.Now.ToLongTimeString, header, remoteAddress, remotePort, vbCrLf, sipMessage)

        TbSipLog.Text &= message
        TbSipLog.SelectionStart = TbSipLog.TextLength
        TbSipLog.ScrollToCaret()

    End Sub

#End Region

#Region "Line State"

    ''' <summary>
    ''' Row index equals line number. The subitem position comes from the column's DisplayIndex, so
    ''' this relies on each column's display position matching the order in which Initialize added
    ''' the subitems.
    ''' </summary>
    Public Sub SetLineStatus(ByVal lineNo As Integer, ByVal message As String)

        Dim lvItem As ListViewItem = LvIncomingCalls.Items(lineNo)
        lvItem.SubItems(ChStatus.DisplayIndex).Text = message

    End Sub

    ''' <summary>
    ''' Same as the two-argument overload, but also writes the remote URI cell. OnTerminatedLine
    ''' passes an empty string here to clear that cell.
    ''' </summary>
    Public Sub SetLineStatus(ByVal lineNo As Integer, ByVal message As String, ByVal remoteURI As String)

        Dim lvItem As ListViewItem = LvIncomingCalls.Items(lineNo)
        lvItem.SubItems(ChStatus.DisplayIndex).Text = message
        lvItem.SubItems(ChRemoteURI.DisplayIndex).Text = remoteURI

    End Sub

    ''' <summary>
    ''' Asks the SDK for the codec negotiated on the line and writes it into that line's codec cell.
    ''' All four media start and stop events call this, so the cell follows the latest media change.
    ''' </summary>
    Public Sub UpdateCodecColumn(ByVal lineNo As Integer)

        Dim NegotiatedCodec As String = SipSdk.GetNegotiatedCodecName(lineNo)
        Dim lvItem As ListViewItem = LvIncomingCalls.Items(lineNo)
        lvItem.SubItems(ChCodec.DisplayIndex).Text = NegotiatedCodec

    End Sub

#End Region

#Region "Update"

    ''' <summary>
    ''' Makes a line current in both places at once: the SDK's PhoneLine and the list selection.
    ''' Clearing first leaves a single selected row, which GetSelectedLine and the click handlers
    ''' assume when they read index 0.
    ''' </summary>
    Private Sub SelectPhoneLine(ByVal lineNo As Integer)

        SipSdk.PhoneLine = lineNo
        LvIncomingCalls.SelectedIndices.Clear()
        LvIncomingCalls.SelectedIndices.Add(lineNo)
        UpdateCallButtons()

    End Sub

    ''' <summary>
    ''' Enables or disables every control that needs a live SDK, including the energy timer, and
    ''' flips the Initialize and Shutdown menu items so only the applicable one can be chosen. It
    ''' enables Dial, Hold, Hangup and Transfer wholesale, so UpdateCallButtons must run afterwards
    ''' to narrow them to the selected line's state.
    ''' </summary>
    Private Sub UpdateControls()

        Dim bInitialized As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)

        UpdateTimer.Enabled = bInitialized
        Btn0.Enabled = bInitialized
        Btn1.Enabled = bInitialized
        Btn2.Enabled = bInitialized
        Btn3.Enabled = bInitialized
        Btn4.Enabled = bInitialized
        Btn5.Enabled = bInitialized
        Btn6.Enabled = bInitialized
        Btn7.Enabled = bInitialized
        Btn8.Enabled = bInitialized
        Btn9.Enabled = bInitialized
        BtnStar.Enabled = bInitialized
        BtnPound.Enabled = bInitialized
        BtnA.Enabled = bInitialized
        BtnB.Enabled = bInitialized
        BtnC.Enabled = bInitialized
        BtnD.Enabled = bInitialized
        BtnFlash.Enabled = bInitialized
        BtnDial.Enabled = bInitialized
        BtnHold.Enabled = bInitialized
        BtnHangup.Enabled = bInitialized
        BtnTransfer.Enabled = bInitialized
        BtnPager.Enabled = bInitialized

        TbSpeakerVolume.Enabled = bInitialized
        CbSpeakerMute.Enabled = bInitialized
        TbMicrophoneVolume.Enabled = bInitialized
        CbMicrophoneMute.Enabled = bInitialized

        BtnStartPlaying.Enabled = bInitialized
        BtnStopPlaying.Enabled = bInitialized
        BtnStartRecording.Enabled = bInitialized
        BtnStopRecording.Enabled = bInitialized

        CbSpeakerDevice.Enabled = bInitialized
        CbMicrophoneDevice.Enabled = bInitialized

        BtnSelectPlayFile.Enabled = bInitialized
        BtnSelectRecordFile.Enabled = bInitialized

        BtnSelectAllVoiceCodecs.Enabled = bInitialized
        BtnDeselectAllVoiceCodecs.Enabled = bInitialized
        BtnAudioCodecUp.Enabled = bInitialized
        BtnAudioCodecDown.Enabled = bInitialized

        ' Inverted on purpose: Initialize is offered only while the SDK is not usable.
        InitializeToolStripMenuItem.Enabled = Not bInitialized
        ShutdownToolStripMenuItem.Enabled = bInitialized
        RegisterToolStripMenuItem.Enabled = bInitialized
        UnregisterToolStripMenuItem.Enabled = bInitialized
        AudioToolStripMenuItem.Enabled = bInitialized

    End Sub

    ''' <summary>
    ''' Sets the call buttons from the selected line's call state. The captions are part of the
    ''' logic: BtnDial_Click tells "Dial" from "Accept", and BtnHold_Click tells "Un Hold" from
    ''' "Hold", to decide which SDK call to make. With no selection all four buttons are disabled.
    ''' </summary>
    Private Sub UpdateCallButtons()


        Dim LineNo As Integer = GetSelectedLine()
        If LineNo >= 0 Then
            BtnHold.Enabled = True
            BtnTransfer.Enabled = True

            Dim CallState As SipSdkDll.ECallState = SipSdk.GetCallState(LineNo)
            ' A free line can only be dialed, so Hangup is disabled.
            If CallState = SipSdkDll.ECallState.SIPSDK_CallState_Free Then
                BtnDial.Enabled = True
                BtnHangup.Enabled = False
                BtnDial.Text = "Dial"
                BtnHangup.Text = "Cancel"
            ElseIf CallState = SipSdkDll.ECallState.SIPSDK_CallState_Inbound Then
                BtnHangup.Enabled = True
                BtnDial.Enabled = True
                BtnDial.Text = "Accept"
                BtnHangup.Text = "Cancel"
            Else
                BtnDial.Enabled = False
                BtnHangup.Enabled = True

                BtnDial.Text = "Dial"
                If CallState = SipSdkDll.ECallState.SIPSDK_CallState_Outbound Then
                    BtnHangup.Text = "Cancel"
                Else
                    BtnHangup.Text = "Hang Up"
                End If
            End If

            ' Either hold state shows "Un Hold", so pressing the button during a remote hold also
            ' calls Unhold.
            If CallState = SipSdkDll.ECallState.SIPSDK_CallState_LocalHeld Or CallState = SipSdkDll.ECallState.SIPSDK_CallState_RemoteHeld Then
                BtnHold.Text = "Un Hold"
            Else
                BtnHold.Text = "Hold"
            End If
        Else
            BtnDial.Enabled = False
            BtnHangup.Enabled = False
            BtnHold.Enabled = False
            BtnTransfer.Enabled = False
        End If

    End Sub

#End Region

#Region "File"

    ''' <summary>
    ''' Configures and starts the SDK from My.Settings, then fills the line, codec and device
    ''' controls from what the SDK reports. It restores the saved device choices, applies the
    ''' settings dialogs' values and optionally registers. The whole body is skipped if the SDK is
    ''' already usable. An exception stops the sequence at the step where it occurred and is
    ''' reported.
    ''' </summary>
    Private Sub InitializeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InitializeToolStripMenuItem.Click


        Try
            Dim bIsInitialized As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)
            If Not bIsInitialized Then
                ' Requested before Initialize; the row count is read back from the SDK afterwards.
                SipSdk.MaxPhoneLines = 8

                ' These defaults apply when the string settings are empty. A non-empty string is
                ' converted implicitly to Integer, so a non-numeric value throws and lands in the
                ' Catch.
                Dim nListenPort As Integer = 5060
                If My.Settings.ListenPort.Length > 0 Then
                    nListenPort = My.Settings.ListenPort
                End If

                Dim nRegisterExpiration As Integer = 3600
                If My.Settings.RegisterExpiration.Length > 0 Then
                    nRegisterExpiration = My.Settings.RegisterExpiration
                End If
                SipSdk.LogEnabled = My.Settings.EnableLogging

                SipSdk.LoginID = My.Settings.LoginID
                SipSdk.Password = My.Settings.Password
                SipSdk.UserID = My.Settings.UserID
                SipSdk.DisplayName = My.Settings.DisplayName
                SipSdk.RegistrationProxy = My.Settings.SIPProxy
                SipSdk.OutboundProxy = My.Settings.OutboundProxy
                SipSdk.Realm = My.Settings.Realm

                ' Handlers are attached before Initialize and Register, so events raised during
                ' start-up and registration reach this form. They are attached once: a later
                ' Initialize, after Shutdown or a failed start, finds them in place.
                If Not HandlersAdded Then
                    AddHandler SipSdk.OnStunSuccessEvent, AddressOf Me.OnStunSuccess
                    AddHandler SipSdk.OnStunFailureEvent, AddressOf Me.OnStunFailure
                    AddHandler SipSdk.OnRegisteredEvent, AddressOf Me.OnRegistered
                    AddHandler SipSdk.OnUnregisteredEvent, AddressOf Me.OnUnregistered
                    AddHandler SipSdk.OnRegisterFailedEvent, AddressOf Me.OnRegisterFailed
                    AddHandler SipSdk.OnAlertingEvent, AddressOf Me.OnAlerting
                    AddHandler SipSdk.OnConnectingLineEvent, AddressOf Me.OnConnectingLine
                    AddHandler SipSdk.OnTerminatedLineEvent, AddressOf Me.OnTerminatedLine
                    AddHandler SipSdk.OnConnectedLineEvent, AddressOf Me.OnConnected
                    AddHandler SipSdk.OnHoldLineEvent, AddressOf Me.OnHold
                    AddHandler SipSdk.OnRemoteHoldLineEvent, AddressOf Me.OnRemoteHold
                    AddHandler SipSdk.OnRedirectSuccessEvent, AddressOf Me.OnRedirectSuccess
                    AddHandler SipSdk.OnRedirectFailureEvent, AddressOf Me.OnRedirectFailure
                    AddHandler SipSdk.OnDtmfDetectedEvent, AddressOf Me.OnDTMF
                    AddHandler SipSdk.OnPlayfileStopEvent, AddressOf Me.OnPlayfileStop
                    AddHandler SipSdk.OnPIMIncomingMessageEvent, AddressOf Me.OnPIMIncomingMessage
                    AddHandler SipSdk.OnLocalMediaStartedEvent, AddressOf Me.OnLocalMediaStarted
                    AddHandler SipSdk.OnLocalMediaStopedEvent, AddressOf Me.OnLocalMediaStoped
                    AddHandler SipSdk.OnRemoteMediaStartedEvent, AddressOf Me.OnRemoteMediaStarted
                    AddHandler SipSdk.OnRemoteMediaStopedEvent, AddressOf Me.OnRemoteMediaStoped
                    AddHandler SipSdk.OnPostPagerMessageResultEvent, AddressOf Me.OnPostPagerMessageResult
                    AddHandler SipSdk.OnOutgoingSipRequestEvent, AddressOf Me.OnOutgoingSipRequest
                    AddHandler SipSdk.OnOutgoingSipResponseEvent, AddressOf Me.OnOutgoingSipResponse
                    AddHandler SipSdk.OnIncomingSipRequestEvent, AddressOf Me.OnIncomingSipRequest
                    AddHandler SipSdk.OnIncomingSipResponseEvent, AddressOf Me.OnIncomingSipResponse
                    HandlersAdded = True
                End If

                ' Transport 0 puts the listen port on UDP, and any other value puts it on TCP. The
                ' other transport's port is set to -1.
                If My.Settings.TransportType = 0 Then
                    SipSdk.UDPPort = nListenPort
                    SipSdk.TCPPort = -1
                Else
                    SipSdk.UDPPort = -1
                    SipSdk.TCPPort = nListenPort
                End If

                SipSdk.RegisterExpiration = nRegisterExpiration

                ' Initialize needs the properties above in place first. Everything below reads
                ' state back from the initialized SDK.
                SipSdk.Initialize(My.Settings.ListenIP)

                ' Builds one row per line, so a row's index is its line number. Each row has an
                ' empty item text plus four subitems: the line number, the status "Free" and two
                ' blank cells.
                LvIncomingCalls.Items.Clear()
                Dim nNumPhoneLines As Integer = SipSdk.MaxPhoneLines
                Dim LineNo As Integer
                For LineNo = 0 To nNumPhoneLines - 1
                    Dim lvItem As ListViewItem = LvIncomingCalls.Items.Add(String.Empty)
                    lvItem.SubItems.Add(CStr(LineNo))
                    lvItem.SubItems.Add("Free")
                    lvItem.SubItems.Add("")
                    lvItem.SubItems.Add("")
                Next
                SelectPhoneLine(0)

                ' All codecs start selected. Each SelectedIndices.Add raises
                ' LbCodecs_SelectedIndexChanged, which rewrites the SDK's codec selection from the
                ' list, so a list position and its SDK codec index must stay equal.
                LbCodecs.Items.Clear()
                Dim nNumCodecs As Integer = SipSdk.VoiceCodecCount
                For CodecNo As Integer = 0 To nNumCodecs - 1
                    Dim sCodec As String = SipSdk.GetVoiceCodecName(CodecNo)

                    Dim nIndex As Integer = LbCodecs.Items.Add(sCodec)
                    LbCodecs.SelectedIndices.Add(nIndex)
                Next

                ' Lists the output devices and preselects the one the SDK currently uses, falling
                ' back to the first entry if that name is not found. Setting SelectedIndex raises
                ' CbSpeakerDevice_SelectedIndexChanged, which writes the name back to the SDK.
                CbSpeakerDevice.Items.Clear()
                Dim nNumDevices As Integer = SipSdk.OutDevNum
                Dim sCurrentDeviceName As String = SipSdk.OutputDeviceName
                Dim nCurrentDeviceIndex As Integer = 0
                If nNumDevices > 0 Then
                    For DeviceNo As Integer = 0 To nNumDevices - 1
                        Dim sDeviceName As String = SipSdk.GetOutDevName(DeviceNo)

                        Dim nIndex As Integer = CbSpeakerDevice.Items.Add(sDeviceName)
                        If sDeviceName = sCurrentDeviceName Then
                            nCurrentDeviceIndex = nIndex
                        End If
                    Next
                    CbSpeakerDevice.SelectedIndex = nCurrentDeviceIndex
                End If
                ' Setting a TrackBar's Value from code does not raise Scroll, so the volume is
                ' only displayed here, not written back.
                Dim nSpeakerVolume As Integer = SipSdk.SpeakerVolume
                TbSpeakerVolume.Value = nSpeakerVolume
                Dim bMute As Boolean = SipSdk.SpeakerMuted
                CbSpeakerMute.Checked = bMute

                ' Same pattern for input devices, reusing the locals from the speaker block.
                CbMicrophoneDevice.Items.Clear()
                nNumDevices = SipSdk.InDevNum
                sCurrentDeviceName = SipSdk.InputDeviceName
                nCurrentDeviceIndex = 0
                If nNumDevices > 0 Then
                    For DeviceNo As Integer = 0 To nNumDevices - 1
                        Dim sDeviceName As String = SipSdk.GetInDevName(DeviceNo)

                        Dim nIndex As Integer = CbMicrophoneDevice.Items.Add(sDeviceName)
                        If sDeviceName = sCurrentDeviceName Then
                            nCurrentDeviceIndex = nIndex
                        End If
                    Next
                    CbMicrophoneDevice.SelectedIndex = nCurrentDeviceIndex
                End If
                Dim nMicrophoneVolume As Integer = SipSdk.MicrophoneVolume
                TbMicrophoneVolume.Value = nMicrophoneVolume
                bMute = SipSdk.MicrophoneMuted
                CbMicrophoneMute.Checked = bMute

                UpdateControls()
                UpdateCallButtons()

                ' Indices saved at the last Shutdown override the SDK's current devices. A value
                ' of -1, stored when nothing was selected, leaves the preselection alone. The
                ' saved index refers to the device list's order at the time it was saved.
                If My.Settings.SpeakerDevice >= 0 Then
                    CbSpeakerDevice.SelectedIndex = My.Settings.SpeakerDevice
                End If
                If My.Settings.MicrophoneDevice >= 0 Then
                    CbMicrophoneDevice.SelectedIndex = My.Settings.MicrophoneDevice
                End If

                ' Copies the values kept by the account, phone and audio settings forms into the
                ' SDK. This runs before the optional Register call below.
                AccountSettingsForm.ApplyNATSettings(SipSdk)
                PhoneSettingsForm.ApplySettings(SipSdk)
                AudioSettingsForm.ApplySettings(SipSdk)


                ' With AutoRegister, the status shows "Registering..." until OnRegistered or
                ' OnRegisterFailed replaces it.
                If My.Settings.AutoRegister Then
                    SipSdk.Register()
                    SetStatus("Registering...")
                Else
                    SetStatus("Initialized")
                End If
            End If

        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the device selections before clearing the boxes, because clearing resets SelectedIndex
    ''' to -1. It then shuts the SDK down, empties the lists, disables the controls and closes every
    ''' pager window.
    ''' </summary>
    Private Sub ShutdownToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShutdownToolStripMenuItem.Click

        Try
            Dim bIsInitialized As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)
            If bIsInitialized Then
                My.Settings.SpeakerDevice = CbSpeakerDevice.SelectedIndex
                My.Settings.MicrophoneDevice = CbMicrophoneDevice.SelectedIndex

                SipSdk.Shutdown()
                LvIncomingCalls.Items.Clear()
                CbSpeakerDevice.Items.Clear()
                CbMicrophoneDevice.Items.Clear()
                LbCodecs.Items.Clear()

                UpdateControls()

                ' Closes one window per pass and restarts the enumeration, since the dictionary
                ' can change while a window closes. The loop ends only when closing takes the
                ' entry out of PagerForms through RemovePagerForm, as nothing else in this loop
                ' removes it.
                While PagerForms.Count > 0
                    For Each Pager As PagerForm In PagerForms.Values
                        Pager.Close()
                        Exit For
                    Next
                End While

                SetStatus("Not initialized")
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click

        Me.Close()

    End Sub

#End Region

#Region "Settings"

    ''' <summary>
    ''' Only an accepted dialog pushes the identity settings into a running SDK.
    ''' </summary>
    Private Sub SIPAccountToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SIPAccountToolStripMenuItem.Click

        Dim dlg As New AccountSettingsForm(Me, SipSdk)
        Dim result As DialogResult = dlg.ShowDialog(Me)

        If DialogResult.OK = result Then
            UpdateFromHeader()
        End If

    End Sub

    Private Sub AudioToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AudioToolStripMenuItem.Click

        ' The dialog receives the SDK object; its result is not checked here.
        Dim dlg As New AudioSettingsForm(SipSdk)
        dlg.ShowDialog(Me)

    End Sub

    Private Sub PhoneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PhoneToolStripMenuItem.Click

        ' The dialog receives the SDK object; its result is not checked here.
        Dim dlg As New PhoneSettingsForm(SipSdk)
        dlg.ShowDialog(Me)

    End Sub

#End Region

#Region "SIP Phone"

    '///////////////////////////////////////////////////////////////
    '// Registration
    '///////////////////////////////////////////////////////////////

    Private Sub RegisterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterToolStripMenuItem.Click

        Try
            ' The status text here is provisional; the registration events overwrite it with the
            ' outcome.
            SipSdk.Register()
            SetStatus("Registering... " & My.Settings.SIPProxy)
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub UnregisterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnregisterToolStripMenuItem.Click

        Try
            ' As with Register, the final status comes from OnUnregistered.
            SipSdk.UnRegister()
            SetStatus("Un-registering... " & My.Settings.SIPProxy)
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    '///////////////////////////////////////////////////////////////
    '// Form Load/Unload
    '///////////////////////////////////////////////////////////////

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        ' Created first, because the account dialog below and every later handler use it; the form
        ' passes itself to the wrapper.
        SipSdk = New SipSdkDllWrapper(Me)

        ' If the login ID or proxy is missing, the account dialog is forced up before the main
        ' window appears. It is shown in the taskbar so it can be found while the main window is
        ' not yet visible.
        If String.IsNullOrEmpty(My.Settings.LoginID) Or String.IsNullOrEmpty(My.Settings.SIPProxy) Then

            Dim dlg As New AccountSettingsForm(Me, SipSdk)
            dlg.ShowInTaskbar = True
            dlg.ShowDialog(Me)

        End If

        ' Sets control enablement while the SDK is not yet initialized; only the Initialize path
        ' later enables the phone controls.
        UpdateControls()

        ' Restores the last dial target and file paths, which FormClosing saves.
        TbSipUri.Text = My.Settings.SipUri
        TbPlayFile.Text = My.Settings.PlayFile
        TbRecordFile.Text = My.Settings.RecordFile

    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Exceptions are swallowed so a failure while saving the text boxes never blocks closing.
        Try
            My.Settings.SipUri = TbSipUri.Text
            My.Settings.PlayFile = TbPlayFile.Text
            My.Settings.RecordFile = TbRecordFile.Text

        Catch ex As Exception

        End Try

    End Sub

    '////////////////////////////////////////////////////////////
    '// Button Dial, Hangup
    '////////////////////////////////////////////////////////////
    Private Sub Btn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn1.Click

        ' Each keypad button sends one DTMF character on the SDK's current line and shows any
        ' failure through ReportError.
        Try
            SipSdk.SendDTMF("1")

        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub Btn2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn2.Click

        Try
            SipSdk.SendDTMF("2")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub Btn3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn3.Click

        Try
            SipSdk.SendDTMF("3")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub Btn4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn4.Click

        Try
            SipSdk.SendDTMF("4")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub Btn5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn5.Click

        Try
            SipSdk.SendDTMF("5")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub Btn6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn6.Click

        Try
            SipSdk.SendDTMF("6")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub Btn7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn7.Click

        Try
            SipSdk.SendDTMF("7")
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    Private Sub Btn8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn8.Click

        Try
            SipSdk.SendDTMF("8")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub Btn9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn9.Click

        Try
            SipSdk.SendDTMF("9")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub Btn0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn0.Click

        Try
            SipSdk.SendDTMF("0")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnStar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnStar.Click

        Try
            SipSdk.SendDTMF("*")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnPound_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPound.Click

        Try
            SipSdk.SendDTMF("#")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnA.Click

        Try
            SipSdk.SendDTMF("A")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnB.Click

        Try
            SipSdk.SendDTMF("B")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnC.Click

        Try
            SipSdk.SendDTMF("C")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnD.Click

        Try
            SipSdk.SendDTMF("D")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnFlash_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFlash.Click

        Try
            ' Flash is sent as the character "!" through the same DTMF call.
            SipSdk.SendDTMF("!")
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnDial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDial.Click

        Try
            ' The caption set by UpdateCallButtons selects the action: "Dial" places a call to the
            ' dial box URI, and "Accept" answers the incoming call on the current line.
            If BtnDial.Text = "Dial" Then
                Dim RemoteURI As String = GetSipUri()
                SipSdk.Connect(RemoteURI)

                Dim Status As String = "Dialing..."
                ' Read from the SDK after Connect. The selection handlers keep PhoneLine equal to
                ' the selected row, so the "Dialing..." text lands on that row.
                Dim LineNo As Integer = SipSdk.PhoneLine
                SetLineStatus(LineNo, Status, RemoteURI)
                SetStatus(Status & " " & RemoteURI)
                UpdateCallButtons()
            Else
                SipSdk.AcceptCall()
                UpdateCallButtons()
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnHangup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHangup.Click

        Try
            ' Acts on the SDK's current line. The row is not reset here; OnTerminatedLine is where
            ' a line returns to Free.
            SipSdk.Disconnect()
        Catch ex As Exception
            ReportError(ex)
        End Try


    End Sub

    Private Sub BtnHold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHold.Click

        Try

            ' The caption chooses between Unhold and Hold. This handler does not touch the row or
            ' the buttons; the hold events do.
            If BtnHold.Text = "Un Hold" Then
                SipSdk.Unhold()
            Else
                SipSdk.Hold()
            End If

        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    '////////////////////////////////////////////////////////////
    ' Transfer, Conference
    '////////////////////////////////////////////////////////////

    Private Sub BtnTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTransfer.Click

        Try
            Dim sUri As String = GetSipUri()

            ' With an empty dial box, a busy selected line opens SelectLineForm for that line, and
            ' a free line does nothing. With a URI, TransferCall sends the current call to it.
            If String.IsNullOrEmpty(sUri) Then
                Dim LineNo As Integer = LvIncomingCalls.SelectedIndices(0)
                Dim CallState As SipSdkDll.ECallState = SipSdk.GetCallState(LineNo)

                If CallState <> SipSdkDll.ECallState.SIPSDK_CallState_Free Then
                    Dim dlg As New SelectLineForm(SipSdk, LineNo)
                    dlg.ShowDialog(Me)
                End If
            Else
                SipSdk.TransferCall(sUri)
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the SDK's PhoneLine on the selected row. A change that leaves nothing selected is
    ''' ignored, so PhoneLine keeps the last line.
    ''' </summary>
    Private Sub LvIncomingCalls_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvIncomingCalls.SelectedIndexChanged

        If LvIncomingCalls.SelectedIndices.Count > 0 Then
            Dim LineNo As Integer = LvIncomingCalls.SelectedIndices(0)
            SipSdk.PhoneLine = LineNo
            UpdateCallButtons()
        End If

    End Sub

    ''' <summary>
    ''' The check box stands for conference membership. Checking a connected or held line joins it
    ''' to the conference, and unchecking a conferenced line removes it. Any other change is undone
    ''' by forcing the box unchecked. That assignment raises this event again, which falls into the
    ''' same branch and makes no further change.
    ''' </summary>
    Private Sub LvIncomingCalls_ItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles LvIncomingCalls.ItemChecked

        Dim LineNo As Integer = e.Item.Index
        Dim CallState As SipSdkDll.ECallState = SipSdk.GetCallState(LineNo)

        If e.Item.Checked And (CallState = SipSdkDll.ECallState.SIPSDK_CallState_Connected Or CallState = SipSdkDll.ECallState.SIPSDK_CallState_LocalHeld Or CallState = SipSdkDll.ECallState.SIPSDK_CallState_RemoteHeld) Then
            ' PhoneLine is set first because ConferenceJoin and ConferenceRemove take no line
            ' argument.
            SipSdk.PhoneLine = LineNo
            SipSdk.ConferenceJoin()
        ElseIf Not e.Item.Checked And CallState = SipSdkDll.ECallState.SIPSDK_CallState_Conferenced Then
            SipSdk.PhoneLine = LineNo
            SipSdk.ConferenceRemove()
        Else
            e.Item.Checked = False
        End If

    End Sub

    '/////////////////////////////////////////////////////////////
    ' Pager
    '/////////////////////////////////////////////////////////////

    Private Sub BtnPager_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPager.Click

        ' A free line, or no selection, opens a conversation with the dial box URI; a busy line
        ' opens the window for that call's remote URI.
        If LvIncomingCalls.SelectedIndices.Count > 0 Then

            Dim LineNo As Integer = LvIncomingCalls.SelectedIndices(0)
            Dim CallState As SipSdkDll.ECallState = SipSdk.GetCallState(LineNo)

            If CallState = SipSdkDll.ECallState.SIPSDK_CallState_Free Then
                Dim RemoteURI As String = GetSipUri()
                ShowPagerForm(True, RemoteURI)
            Else
                Dim RemoteURI As String = SipSdk.GetRemoteURI(LineNo)
                ShowPagerForm(False, RemoteURI)
            End If

        Else
            Dim RemoteURI As String = GetSipUri()
            ShowPagerForm(True, RemoteURI)
        End If

    End Sub

#End Region

#Region "Audio Devices"

    '////////////////////////////////////////////////////////////
    ' Speaker
    '////////////////////////////////////////////////////////////
    Private Sub TbSpeakerVolume_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbSpeakerVolume.Scroll

        Try
            ' Each user move of the slider writes the new value to the SDK immediately.
            SipSdk.SpeakerVolume = TbSpeakerVolume.Value
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub CbSpeakerMute_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbSpeakerMute.CheckedChanged

        Try
            ' Also runs when Initialize sets Checked from the SDK's own mute state, which writes
            ' the same value back.
            SipSdk.SpeakerMuted = CbSpeakerMute.Checked
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub CbSpeakerDevice_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbSpeakerDevice.SelectedIndexChanged

        Try
            ' The device is chosen by name, taken from the text of the selected entry.
            Dim sDevice As String = CbSpeakerDevice.Items(CbSpeakerDevice.SelectedIndex)
            SipSdk.OutputDeviceName = sDevice
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    '////////////////////////////////////////////////////////////
    ' Microphone
    '////////////////////////////////////////////////////////////
    Private Sub TbMicrophoneVolume_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbMicrophoneVolume.Scroll

        Try
            ' Each user move of the slider writes the new value to the SDK immediately.
            SipSdk.MicrophoneVolume = TbMicrophoneVolume.Value
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub CbMicrophoneMute_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbMicrophoneMute.CheckedChanged

        Try
            ' Also runs when Initialize sets Checked from the SDK's own mute state, which writes
            ' the same value back.
            SipSdk.MicrophoneMuted = CbMicrophoneMute.Checked
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub CbMicrophoneDevice_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbMicrophoneDevice.SelectedIndexChanged

        Try
            Dim sDevice As String = CbMicrophoneDevice.Items(CbMicrophoneDevice.SelectedIndex)
            SipSdk.InputDeviceName = sDevice
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub


#End Region

#Region "Play/Record"



    '//////////////////////////////////////////////////
    '// Play File
    '//////////////////////////////////////////////////

    Private Sub BtnSelectPlayFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelectPlayFile.Click

        ' Only a confirmed choice replaces the path; Start Playing reads the box when it is
        ' pressed.
        Dim dr As DialogResult = OfdOpenPlayFile.ShowDialog

        If dr = DialogResult.OK Then
            TbPlayFile.Text = OfdOpenPlayFile.FileName
        End If

    End Sub

    Private Sub BtnStartPlaying_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnStartPlaying.Click

        Try
            ' An empty path is ignored without a message. Playback targets the SDK's current line,
            ' which the status then names.
            If TbPlayFile.Text.Length > 0 Then
                SipSdk.StartPlaying(TbPlayFile.Text)

                Dim LineNo As Integer = SipSdk.PhoneLine

                SetStatus("Started playing file on line# " & LineNo)
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnStopPlaying_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnStopPlaying.Click

        Try
            ' The status for the stop arrives through OnPlayfileStop rather than being set here.
            SipSdk.StopPlaying()

        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    '//////////////////////////////////////////////////
    ' Record file
    '//////////////////////////////////////////////////

    Private Sub BtnSelectRecordFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelectRecordFile.Click

        ' Only a confirmed choice replaces the path; Start Recording reads the box when it is
        ' pressed.
        Dim dr As DialogResult = SfdSaveRecordFile.ShowDialog()
        If dr = DialogResult.OK Then
            TbRecordFile.Text = SfdSaveRecordFile.FileName
        End If

    End Sub

    Private Sub BtnStartRecording_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnStartRecording.Click

        Try
            ' An empty path is ignored without a message. Recording targets the SDK's current
            ' line.
            If TbRecordFile.Text.Length > 0 Then

                SipSdk.StartRecording(TbRecordFile.Text)
                Dim LineNo As Integer = SipSdk.PhoneLine
                SetStatus("Started recording file on line# " & LineNo)
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnStopRecording_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnStopRecording.Click

        Try
            ' Unlike playback, the status for stopping a recording is written here directly.
            SipSdk.StopRecording()
            Dim LineNo As Integer = SipSdk.PhoneLine
            SetStatus("Stopped recording file on line# " & LineNo)
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

#End Region

#Region "Energy"

    ''' <summary>
    ''' Polls the SDK's energy levels on each tick; the timer runs only while UpdateControls has it
    ''' enabled. CInt rounds halves to even, so 42.5 shows as 42 and 43.5 as 44.
    ''' </summary>
    Private Sub UpdateTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateTimer.Tick

        Dim dEnergy As Double

        dEnergy = SipSdk.SpeakerEnergy
        PbSpeakerEnergy.Value = CInt(dEnergy)

        dEnergy = SipSdk.MicrophoneEnergy
        PbMicrophoneEnergy.Value = CInt(dEnergy)

    End Sub

#End Region

#Region "Codec"

    Private Sub BtnSelectAllVoiceCodecs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelectAllVoiceCodecs.Click

        Try
            ' Selects every codec in the SDK, then mirrors that in the list. Each Clear and Add
            ' raises LbCodecs_SelectedIndexChanged, which resyncs the SDK from the partial
            ' selection. The SDK therefore ends with every codec selected only after the last Add.
            SipSdk.SelectAllVoiceCodecs()

            LbCodecs.SelectedIndices.Clear()
            For CodecNo As Integer = 0 To LbCodecs.Items.Count - 1
                LbCodecs.SelectedIndices.Add(CodecNo)
            Next

        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub BtnDeselectAllVoiceCodecs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDeselectAllVoiceCodecs.Click

        Try
            SipSdk.DeselectAllVoiceCodecs()
            ' Clearing raises LbCodecs_SelectedIndexChanged, which deselects everything again and
            ' selects nothing.
            LbCodecs.SelectedIndices.Clear()

        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the SDK's codec selection from scratch on every change: it deselects all, then
    ''' selects each selected list index. This relies on list position equaling SDK codec index,
    ''' which the Up and Down handlers keep by mirroring each SDK move in the list.
    ''' </summary>
    Private Sub LbCodecs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LbCodecs.SelectedIndexChanged

        Try
            SipSdk.DeselectAllVoiceCodecs()

            For Each Item As Integer In LbCodecs.SelectedIndices
                SipSdk.SelectVoiceCodec(Item)
            Next
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Moves the selected codec one place earlier in the SDK, then swaps the same pair in the list.
    ''' Example: in a, b, c with c selected (index 2), b at index 1 is removed, giving a, c, and
    ''' reinserted at 2, giving a, c, b. The guard rejects no selection (-1) and the first item.
    ''' </summary>
    Private Sub BtnAudioCodecUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAudioCodecUp.Click


        Dim CodecNo As Integer = LbCodecs.SelectedIndex
        If CodecNo > 0 Then
            Dim NewCodecNo As Integer = CodecNo - 1
            SipSdk.SetAudioCodecIndex(CodecNo, NewCodecNo)

            Dim NeighborItem As Object = LbCodecs.Items(NewCodecNo)
            LbCodecs.Items.RemoveAt(NewCodecNo)
            LbCodecs.Items.Insert(CodecNo, NeighborItem)
        End If

    End Sub

    ''' <summary>
    ''' Example: items a, b, c with a selected (index 0). b is removed and reinserted at 0, giving
    ''' b, a, c. The guard rejects no selection (-1) and the last item, so NewCodecNo is always a
    ''' valid index.
    ''' </summary>
    Private Sub BtnAudioCodecDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAudioCodecDown.Click

        Dim CodecNo As Integer = LbCodecs.SelectedIndex
        If CodecNo >= 0 And CodecNo < LbCodecs.Items.Count - 1 Then
            Dim NewCodecNo As Integer = CodecNo + 1
            SipSdk.SetAudioCodecIndex(CodecNo, NewCodecNo)

            Dim NeighborItem As Object = LbCodecs.Items(NewCodecNo)
            LbCodecs.Items.RemoveAt(NewCodecNo)
            LbCodecs.Items.Insert(CodecNo, NeighborItem)
        End If

    End Sub

#End Region

#Region "SipSdk Events"

    ''' <summary>
    ''' The status shows the registered URI with its account index from GetSipAccountIndex.
    ''' </summary>
    Private Sub OnRegistered(ByVal sLocalURI As String)

        Dim accountIndex As Integer = SipSdk.GetSipAccountIndex(sLocalURI)
        SetStatus("Successfully registered " & sLocalURI & " (" & accountIndex.ToString & ")")

    End Sub

    Private Sub OnRegisterFailed(ByVal sLocalURI As String, ByVal cause As SipSdkDll.EStateCause)

        ' The code and text come from the SDK's registration properties. For example, 403 gives
        ' "Failed to register: 403: <text> <uri> (<index>)".
        Dim ResponseCode As Integer = SipSdk.RegistrationResponseCode
        Dim ResponseText As String = SipSdk.RegistrationResponseText
        Dim accountIndex As Integer = SipSdk.GetSipAccountIndex(sLocalURI)
        SetStatus("Failed to register: " & ResponseCode & ": " & ResponseText & " " & sLocalURI & " (" & accountIndex.ToString & ")")

    End Sub

    Private Sub OnUnregistered(ByVal sLocalURI As String)

        Dim accountIndex As Integer = SipSdk.GetSipAccountIndex(sLocalURI)

        SetStatus("Successfully un-registered " & sLocalURI & " (" & accountIndex.ToString & ")")

    End Sub

    Private Sub OnStunSuccess()
        ' The NAT server setting is appended so the status names the server used.
        SetStatus("STUN binding has been obtained successfully " & My.Settings.NatServer)
    End Sub

    Private Sub OnStunFailure()
        SetStatus("Failed to obtain STUN binding " & My.Settings.NatServer)
    End Sub

    Private Sub OnConnectingLine(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)

        Try


            ' An incoming call makes its line current and selected, so Dial shows Accept for it.
            ' The form is then brought to the front so the call is noticed.
            SelectPhoneLine(nLine)

            Dim Status As String = "Incoming call"
            SetLineStatus(nLine, Status, sFromURI)

            SetStatus(Status, sFromURI, sLocalURI)
            UpdateCallButtons()
            Me.BringToFront()
        Catch ex As Exception
            ReportError(ex)
        End Try

    End Sub

    Private Sub OnAlerting(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)

        Dim Status As String = "Alerting..."
        ' Row, status bar and buttons are refreshed together. UpdateCallButtons reads the call
        ' state from the SDK, not from this text.
        SetLineStatus(nLine, Status, sFromURI)

        SetStatus(Status, sFromURI, sLocalURI)
        UpdateCallButtons()

    End Sub

    Private Sub OnConnected(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)

        Dim Status As String = "Connected"
        ' Row, status bar and buttons are refreshed together. UpdateCallButtons reads the call
        ' state from the SDK, not from this text.
        SetLineStatus(nLine, Status, sFromURI)

        SetStatus(Status, sFromURI, sLocalURI)
        UpdateCallButtons()
    End Sub

    Private Sub OnTerminatedLine(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)


        ' Resets the line's row. If the box was checked, unchecking it raises
        ' LvIncomingCalls_ItemChecked; the status then returns to Free and the remote URI cell is
        ' blanked.
        Dim lvItem As ListViewItem = LvIncomingCalls.Items(nLine)
        lvItem.Checked = False
        SetLineStatus(nLine, "Free", String.Empty)


        ' The ended call's response code and text are read per line from the SDK for the status
        ' bar.
        Dim ResponseCode As Integer = SipSdk.GetLineResponseCode(nLine)
        Dim ResponseText As String = SipSdk.GetLineResponseText(nLine)

        SetStatus("Disconnected: " & ResponseCode & ": " & ResponseText, sFromURI, sLocalURI)
        UpdateCallButtons()

    End Sub

    Private Sub OnHold(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)

        Dim Status As String = "Local Hold"
        ' Row and status show a local hold; UpdateCallButtons then relabels Hold to "Un Hold" from
        ' the SDK state.
        SetLineStatus(nLine, Status, sFromURI)
        SetStatus(Status, sFromURI, sLocalURI)
        UpdateCallButtons()

    End Sub

    Private Sub OnRemoteHold(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)

        Dim Status As String = "Remote Hold"
        ' Row and status show a remote hold; the Hold button also becomes "Un Hold" in this state.
        SetLineStatus(nLine, Status, sFromURI)
        SetStatus(Status, sFromURI, sLocalURI)
        UpdateCallButtons()

    End Sub

    Private Sub OnRedirectSuccess(ByVal sLocalURI As String, ByVal nLine As Integer)
        ' Only the status bar changes; the row keeps its previous text.
        SetStatus("Call transfer succeeded on line# " & nLine)
    End Sub

    Private Sub OnRedirectFailure(ByVal sLocalURI As String, ByVal nLine As Integer)
        ' A failure is also written to the line's row, using the overload that leaves the remote
        ' URI cell alone.
        SetLineStatus(nLine, "Call transfer failed")
        SetStatus("Call transfer failed on line# " & nLine)
    End Sub

    Private Sub OnDTMF(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer, ByVal nSignal As Integer)
        ' The detected signal is shown as its integer value, together with the line number.
        SetStatus("DTMF detected " & nSignal & " on line# " & nLine, sFromURI, sLocalURI)
    End Sub

    Private Sub OnPlayfileStop(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)
        SetStatus("Stopped playing file on line# " & nLine, sFromURI, sLocalURI)
    End Sub

    Private Sub OnPIMIncomingMessage(ByVal sFromURI As String, ByVal sSubject As String, ByVal sMessage As String)

        ' Opens or raises the sender's pager window and appends the message under the sender's
        ' user name; the subject is not displayed.
        Dim Pager As PagerForm = ShowPagerForm(False, sFromURI)
        Dim UserName As String = SipSdk.URLGetUserName(sFromURI)
        Pager.AddMessage(UserName, sMessage)

    End Sub

    Private Sub OnPostPagerMessageResult(ByVal sRemoteURI As String, ByVal sMessageText As String, ByVal nStatusCode As Integer, ByVal sStatusText As String)

        ' Matches the send result to a cached window by AOR and re-enables its message box whether
        ' or not the send succeeded.
        Dim Pager As PagerForm = Nothing
        Dim RemoteAOR As String = SipSdk.URLGetAOR(sRemoteURI)
        If PagerForms.ContainsKey(RemoteAOR) Then
            Pager = PagerForms(RemoteAOR)
            Pager.TbMessage.Enabled = True
        End If
        ' A status from 200 to 299 counts as sent. Anything else, such as 404 or a provisional
        ' 180, reports a failure in the status bar and leaves the typed text in place for another
        ' try.
        If nStatusCode < 200 Or nStatusCode > 299 Then
            SetStatus("Failed to send message: " & sStatusText & " to " & sRemoteURI)
        Else
            ' Pager is Nothing when no window is cached for that AOR; in that case a success shows
            ' nothing.
            If Not IsNothing(Pager) Then
                Dim FromURI As String = SipSdk.UserID
                Pager.AddMessage(FromURI, sMessageText)
                Pager.TbMessage.Text = String.Empty
            End If
        End If
    End Sub

    Private Sub OnLocalMediaStarted(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)
        ' All four media events share one action: refresh the codec cell for the line.
        UpdateCodecColumn(nLine)
    End Sub

    Private Sub OnLocalMediaStoped(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)
        UpdateCodecColumn(nLine)
    End Sub

    Private Sub OnRemoteMediaStarted(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)
        UpdateCodecColumn(nLine)
    End Sub


    Private Sub OnRemoteMediaStoped(ByVal sFromURI As String, ByVal sLocalURI As String, ByVal nLine As Integer)
        UpdateCodecColumn(nLine)
    End Sub

    Private Sub OnIncomingSipRequest(ByVal psSIPMessage As String, ByVal sRemoteAddress As String, ByVal nRemotePort As Integer)
        ' The four SIP message events feed the log, each with its own direction label.
        AddSipLog("Received request from", psSIPMessage, sRemoteAddress, nRemotePort)
    End Sub

    Private Sub OnIncomingSipResponse(ByVal psSIPMessage As String, ByVal sRemoteAddress As String, ByVal nRemotePort As Integer)
        AddSipLog("Received response from", psSIPMessage, sRemoteAddress, nRemotePort)
    End Sub

    Private Sub OnOutgoingSipRequest(ByVal psSIPMessage As String, ByVal sRemoteAddress As String, ByVal nRemotePort As Integer)
        AddSipLog("Request sent to", psSIPMessage, sRemoteAddress, nRemotePort)
    End Sub

    Private Sub OnOutgoingSipResponse(ByVal psSIPMessage As String, ByVal sRemoteAddress As String, ByVal nRemotePort As Integer)
        AddSipLog("Response sent to", psSIPMessage, sRemoteAddress, nRemotePort)
    End Sub

#End Region


End Class
