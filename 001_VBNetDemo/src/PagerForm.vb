Imports selvorix.SipSdkLibrary

Public Class PagerForm
    Private OwnerMainForm As MainForm
    Private SipSdk As SipSdkDllWrapper

    Friend Sub New(ByVal mainForm As MainForm, ByVal SipSdk As SipSdkDllWrapper)
        InitializeComponent()
        Me.OwnerMainForm = mainForm
        Me.SipSdk = SipSdk
    End Sub

    ''' <summary>
    ''' Adds one line, "name: text", to the conversation.
    ''' </summary>
    Friend Sub AddMessage(ByVal name As String, ByVal text As String)
        TbConversation.AppendText(name & ": " & text & vbCrLf)
    End Sub

    ''' <summary>
    ''' The text stays in TbMessage, disabled, until MainForm.OnPostPagerMessageResult answers:
    ''' it is cleared after a 2xx and kept to send again otherwise.
    ''' </summary>
    Private Sub BtnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSend.Click
        Try
            If TbMessage.Text.Length > 0 Then
                SipSdk.PostPagerMessage(TbDestinationURI.Text, TbMessage.Text, String.Empty)
                TbMessage.Enabled = False
            End If
        Catch ex As Exception
            OwnerMainForm.ReportError(ex)
        End Try
    End Sub

    Private Sub PagerForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        OwnerMainForm.RemovePagerForm(Me)
    End Sub
End Class
