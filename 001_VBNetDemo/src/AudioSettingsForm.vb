''' <summary>
''' Shows and saves the SDK's echo cancellation, echo tail, noise reduction and gain control options
''' in the application settings. The shared ApplySettings pushes the stored values to an SDK
''' instance without opening the form. The constructor fills the controls from the settings, and the
''' OK handler writes the controls first to the SDK and then to the settings.
''' </summary>
Public Class AudioSettingsForm
    Private SipSdk As selvorix.SipSdkLibrary.SipSdkDllWrapper

    Friend Shared Sub ApplySettings(ByVal SipSdk As selvorix.SipSdkLibrary.SipSdkDllWrapper)
        ' if EchoTail wasn't set, we take it over from the SDK
        If My.Settings.EchoTail > 0 Then
            SipSdk.EchoTail = My.Settings.EchoTail
        End If

        SipSdk.AEC = My.Settings.AEC
        SipSdk.NoiseReduction = My.Settings.NoiseReduction
        SipSdk.AGC = My.Settings.AGC
    End Sub

    Friend Sub New(ByVal SipSdk As selvorix.SipSdkLibrary.SipSdkDllWrapper)
        InitializeComponent()
        Me.SipSdk = SipSdk

        ChkAEC.Checked = My.Settings.AEC
        ChkNoiseReduction.Checked = My.Settings.NoiseReduction
        ChkAGC.Checked = My.Settings.AGC

        ' A stored tail of zero or less counts as unset, so the SDK's current value is shown.
        If My.Settings.EchoTail > 0 Then
            NudEchoTail.Value = My.Settings.EchoTail
        Else
            NudEchoTail.Value = SipSdk.EchoTail
        End If

    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        ' If any SDK assignment throws, the later assignments and every settings write are
        ' skipped.
        Try
            SipSdk.AEC = ChkAEC.Checked
            SipSdk.EchoTail = CInt(NudEchoTail.Value)
            SipSdk.NoiseReduction = ChkNoiseReduction.Checked
            SipSdk.AGC = ChkAGC.Checked

            My.Settings.AEC = ChkAEC.Checked
            ' The value is read back from the SDK rather than taken from the control, so the
            ' setting stores whatever the SDK holds after the assignment.
            My.Settings.EchoTail = SipSdk.EchoTail
            My.Settings.NoiseReduction = ChkNoiseReduction.Checked
            My.Settings.AGC = ChkAGC.Checked
        Catch ex As Exception
            MainForm.ReportError(ex)
        End Try
    End Sub
End Class
