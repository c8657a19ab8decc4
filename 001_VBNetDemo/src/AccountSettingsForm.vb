' Dialog that moves SIP account and NAT traversal settings between My.Settings, the form's
' controls and a SIP SDK wrapper. The constructor fills the controls from My.Settings. It locks
' the listen and transport fields once the SDK reports usable. OK stores the control values back
' into My.Settings, then pushes NAT and then SIP values into the SDK through the two shared Apply
' methods. Those methods take the SDK as a parameter, so they can run without the dialog. The
' account buttons and the active-account spinner change the SDK's current account and refill the
' SIP text boxes from the SDK.
Imports selvorix.SipSdkLibrary
Public Class AccountSettingsForm
    Dim OwnerMainForm As MainForm
    Dim SipSdk As SipSdkDllWrapper

    'Apply NAT settings to the SIP SDK object
    Friend Shared Sub ApplyNATSettings(ByVal SipSdk As SipSdkDllWrapper)
        ' Index 0 of the stored NAT type takes the STUN path, and any other index takes the TURN
        ' path.
        If My.Settings.NatType = 0 Then
            ' 3478 is used when the stored port text is empty. Non-numeric text makes CInt throw,
            ' which BtnOK_Click catches and reports.
            Dim natPort As Integer = 3478
            If My.Settings.NatPort.Length > 0 Then
                natPort = CInt(My.Settings.NatPort)
            End If

            ' When IsUsable is False, nothing is sent to the SDK and the status text stays
            ' unchanged.
            Dim bIsUsable As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)
            If bIsUsable = True Then
                Dim natServer As String = My.Settings.NatServer
                ' An empty server name switches STUN off rather than leaving an earlier setting in
                ' place.
                If natServer.Length > 0 Then
                    SipSdk.EnableSTUN(natServer, natPort)
                    If bIsUsable = True Then
                        My.Forms.MainForm.SetStatus("Obtaining STUN binding... " & natServer)
                    End If
                Else
                    SipSdk.DisableSTUN()
                    If bIsUsable = True Then
                        My.Forms.MainForm.SetStatus("STUN disabled")
                    End If
                End If
            End If
        Else
            ' Unlike STUN, TURN also passes the stored username and password.
            Dim bIsUsable As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)
            If bIsUsable = True Then
                Dim natPort As Integer = 3478
                If My.Settings.NatPort.Length > 0 Then
                    natPort = CInt(My.Settings.NatPort)
                End If

                Dim natServer As String = My.Settings.NatServer
                If natServer.Length > 0 Then
                    SipSdk.EnableTURN(natServer, natPort, My.Settings.NatUsername, My.Settings.NatPassword)
                    My.Forms.MainForm.SetStatus("TURN enabled " & natServer)
                Else
                    SipSdk.DisableTURN()
                    My.Forms.MainForm.SetStatus("TURN disabled")
                End If
            End If
        End If
    End Sub

    'Apply SIP settings to the SIP SDK object
    Friend Shared Sub ApplySIPSettings(ByVal SipSdk As SipSdkDllWrapper)
        ' Values are read from My.Settings, so callers must store them first, as BtnOK_Click does.
        ' Listen IP, port, transport and auto-register are not pushed here.
        Dim bIsUsable As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)
        If bIsUsable = True Then
            SipSdk.UserID = My.Settings.UserID
            SipSdk.LoginID = My.Settings.LoginID
            SipSdk.Password = My.Settings.Password
            SipSdk.DisplayName = My.Settings.DisplayName
            SipSdk.RegistrationProxy = My.Settings.SIPProxy
            SipSdk.OutboundProxy = My.Settings.OutboundProxy
            SipSdk.Realm = My.Settings.Realm
        End If
    End Sub

    ''' <summary>
    ''' Reads from the SDK rather than My.Settings, so after the active account changes the boxes
    ''' show the SDK's values for it. It makes no usability check of its own.
    ''' </summary>
    Private Sub SwitchSIPSettings()
        TbUserID.Text = SipSdk.UserID
        TbLoginID.Text = SipSdk.LoginID
        TbPassword.Text = SipSdk.Password
        TbSIPProxy.Text = SipSdk.RegistrationProxy
        TbDisplayName.Text = SipSdk.DisplayName
        TbOutboundProxy.Text = SipSdk.OutboundProxy
        TbRealm.Text = SipSdk.Realm
    End Sub

    'Load SIP settings from the config file for UI elements
    Private Sub LoadSIPSettings()
        TbUserID.Text = My.Settings.UserID
        TbLoginID.Text = My.Settings.LoginID
        TbPassword.Text = My.Settings.Password
        TbSIPProxy.Text = My.Settings.SIPProxy
        TbDisplayName.Text = My.Settings.DisplayName
        TbOutboundProxy.Text = My.Settings.OutboundProxy
        TbRealm.Text = My.Settings.Realm
        TbListenIP.Text = My.Settings.ListenIP
        TbListenPort.Text = My.Settings.ListenPort
        ' The transport type is stored as the combo box index, not as text.
        CbTransportType.SelectedIndex = My.Settings.TransportType
    End Sub

    ''' <summary>
    ''' Example: with 3 accounts, the count spinner spans 1 to 3 and shows 3, and the active spinner
    ''' spans 0 to 2.
    ''' </summary>
    Private Sub UpdateSipAcountCount()
        Dim isSipSdkUsable As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)
        If isSipSdkUsable = True Then
            NudSipAcountCount.Minimum = 1
            NudSipAcountCount.Maximum = SipSdk.SipAccountCount
            NudSipAcountCount.Value = SipSdk.SipAccountCount

            NudActiveSipAccount.Minimum = 0
            NudActiveSipAccount.Maximum = SipSdk.SipAccountCount - 1
            ' If this differs from the spinner's current value, ValueChanged fires, which sets the
            ' active account and overwrites the SIP boxes from the SDK.
            NudActiveSipAccount.Value = SipSdk.ActiveSipAccount
        End If
    End Sub

    'Update controls using current status
    Private Sub UpdateControls()
        ' Listen address, port, transport and auto-register can be edited only while the SDK is
        ' not usable. The count spinner is display-only.
        Dim isSipSdkUsable As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)
        TbListenIP.Enabled = Not isSipSdkUsable
        TbListenPort.Enabled = Not isSipSdkUsable
        CbTransportType.Enabled = Not isSipSdkUsable
        ChkAutoRegister.Enabled = Not isSipSdkUsable

        NudSipAcountCount.Enabled = False
        NudActiveSipAccount.Enabled = isSipSdkUsable
        BtnAddNewSipAccount.Enabled = isSipSdkUsable
        BtnRemoveCurrentSipAccount.Enabled = isSipSdkUsable
    End Sub

    ''' <summary>
    ''' UpdateSipAcountCount runs last, so its ValueChanged side effect can replace the SIP boxes
    ''' that LoadSIPSettings just filled.
    ''' </summary>
    Friend Sub New(ByVal mainForm As MainForm, ByVal SipSdk As SipSdkDllWrapper)
        InitializeComponent()
        Me.OwnerMainForm = mainForm
        Me.SipSdk = SipSdk

        UpdateControls()
        LoadSIPSettings()

        ChkAutoRegister.Checked = My.Settings.AutoRegister
        TbNatServer.Text = My.Settings.NatServer
        TbNatPort.Text = My.Settings.NatPort
        TbNatUsername.Text = My.Settings.NatUsername
        TbNatPassword.Text = My.Settings.NatPassword
        ' Setting SelectedIndex raises SelectedIndexChanged, which sets the enabled state of the
        ' credential boxes to match.
        CbNatType.SelectedIndex = My.Settings.NatType

        UpdateSipAcountCount()
    End Sub

    Private Sub CbNatType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbNatType.SelectedIndexChanged
        ' Only the STUN choice disables the username and password boxes.
        If CbNatType.SelectedItem.ToString = "STUN" Then
            TbNatUsername.Enabled = False
            TbNatPassword.Enabled = False
        Else
            TbNatUsername.Enabled = True
            TbNatPassword.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Any exception is handed to the owner form. Settings assigned before the failing step keep
    ''' their new values, and later ones are skipped.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Try
            My.Settings.NatServer = TbNatServer.Text
            My.Settings.NatPort = TbNatPort.Text
            My.Settings.NatUsername = TbNatUsername.Text
            My.Settings.NatPassword = TbNatPassword.Text
            My.Settings.NatType = CbNatType.SelectedIndex
            ApplyNATSettings(SipSdk)

            My.Settings.LoginID = TbLoginID.Text
            My.Settings.UserID = TbUserID.Text
            My.Settings.Password = TbPassword.Text
            My.Settings.SIPProxy = TbSIPProxy.Text
            My.Settings.OutboundProxy = TbOutboundProxy.Text
            My.Settings.DisplayName = TbDisplayName.Text
            My.Settings.ListenIP = TbListenIP.Text
            My.Settings.ListenPort = TbListenPort.Text
            My.Settings.TransportType = CbTransportType.SelectedIndex
            My.Settings.AutoRegister = ChkAutoRegister.Checked
            ApplySIPSettings(SipSdk)

        Catch ex As Exception
            OwnerMainForm.ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The new account is taken to be the last index and is made active. The button is enabled only
    ''' while the SDK is usable.
    ''' </summary>
    Private Sub BtnAddNewSipAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAddNewSipAccount.Click
        SipSdk.AddSipAccount()
        Dim iNewAccount As Integer = SipSdk.SipAccountCount - 1
        SipSdk.ActiveSipAccount = iNewAccount

        UpdateSipAcountCount()
        SwitchSIPSettings()
    End Sub

    Private Sub BtnRemoveCurrentSipAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRemoveCurrentSipAccount.Click
        Dim isSipSdkUsable As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)
        ' Removal is ignored when only one account exists, so the active spinner's range 0 to
        ' count-1 never becomes empty.
        If isSipSdkUsable = True AndAlso SipSdk.SipAccountCount > 1 Then
            SipSdk.RemoveSipAccount()
            UpdateSipAcountCount()
            SwitchSIPSettings()
        End If
    End Sub

    Private Sub NudActiveSipAccount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NudActiveSipAccount.ValueChanged
        Dim isSipSdkUsable As Boolean = SipSdkDllWrapper.IsUsable(SipSdk)
        If isSipSdkUsable = True Then
            ' The spinner's Decimal value is converted to the integer account index.
            SipSdk.ActiveSipAccount = CInt(NudActiveSipAccount.Value)
            SwitchSIPSettings()
        End If
    End Sub
End Class
