' Settings dialog that loads the stored user settings into its controls, lets the user edit them,
' and on OK writes them back to My.Settings and then pushes them onto the SIP SDK wrapper. The
' shared ApplySettings is the one path from stored settings to the wrapper and can be called
' without a form instance. When the wrapper is usable, the call-related settings are editable and
' logging is locked; otherwise only logging can be changed.
Imports selvorix.SipSdkLibrary

Public Class PhoneSettingsForm
    Friend Shared Sub ApplySettings(ByVal SipSdk As SipSdkDllWrapper)
        Try
            ' A usable wrapper gets the call-related settings; otherwise only the logging flag is
            ' set, matching what UpdateControls lets the user edit.
            If SipSdkDllWrapper.IsUsable(SipSdk) = True Then
                SipSdk.PlayRingtone = My.Settings.PlayRingtone
                SipSdk.RingtoneFile = My.Settings.RingtoneFile
                SipSdk.DndEnabled = My.Settings.DND
                SipSdk.ForwardURI = My.Settings.ForwardURI
                ' An empty interval turns keepalive off. Non-numeric text makes CInt throw, the
                ' Catch below ignores it, and keepalive is left as it was.
                If String.IsNullOrEmpty(My.Settings.KeepaliveInterval) = True Then
                    SipSdk.DisableKeepAlive()
                Else
                    SipSdk.EnableKeepAlive(CInt(My.Settings.KeepaliveInterval))
                End If
            Else
                SipSdk.LogEnabled = My.Settings.EnableLogging
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private SipSdk As SipSdkDllWrapper

    Friend Sub New(ByVal SipSdk As SipSdkDllWrapper)

        Me.InitializeComponent()

        Me.SipSdk = SipSdk

        Me.ChkPlayRingtone.Checked = My.Settings.PlayRingtone
        Me.TbRingtoneFile.Text = My.Settings.RingtoneFile
        Me.ChkDND.Checked = My.Settings.DND
        Me.TbForwardURI.Text = My.Settings.ForwardURI
        Me.TbKeepaliveInterval.Text = My.Settings.KeepaliveInterval
        Me.ChkEnableLogging.Checked = My.Settings.EnableLogging

        UpdateControls()

    End Sub
    Private Sub UpdateControls()
        ' Uses the same usability check as ApplySettings, so the enabled controls are the ones
        ' whose values will be applied.
        Dim Enabled As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)
        Me.ChkPlayRingtone.Enabled = Enabled
        Me.TbRingtoneFile.Enabled = Enabled
        Me.ChkDND.Enabled = Enabled
        Me.TbForwardURI.Enabled = Enabled
        Me.TbKeepaliveInterval.Enabled = Enabled
        Me.ChkEnableLogging.Enabled = Not Enabled
    End Sub
    Private Sub BtnRingtoneBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRingtoneBrowse.Click
        Dim dlgResult As DialogResult

        dlgResult = OfdOpenRingtoneFile.ShowDialog()

        If dlgResult = Windows.Forms.DialogResult.OK Then
            Me.TbRingtoneFile.Text = OfdOpenRingtoneFile.FileName
        End If

    End Sub
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        My.Settings.PlayRingtone = Me.ChkPlayRingtone.Checked
        My.Settings.RingtoneFile = Me.TbRingtoneFile.Text
        My.Settings.DND = Me.ChkDND.Checked
        My.Settings.ForwardURI = MainForm.FormatSipUri(Me.TbForwardURI.Text)
        My.Settings.KeepaliveInterval = Me.TbKeepaliveInterval.Text
        My.Settings.EnableLogging = Me.ChkEnableLogging.Checked

        ' Settings are stored before this call because ApplySettings reads from My.Settings, not
        ' from the controls.
        ApplySettings(Me.SipSdk)

    End Sub
End Class
