Imports selvorix.SipSdkLibrary

Public Class SelectLineForm
    Private SipSdk As SipSdkDllWrapper
    Private SourceLine As Integer
    Private ReadOnly Property DestinationLine() As Integer
        Get
            Dim destLine As Integer = 0

            If Me.LvCallList.SelectedIndices.Count > 0 Then
                destLine = Me.LvCallList.SelectedIndices(0)
            End If

            Return destLine
        End Get
    End Property

    Friend Sub New(ByVal SipSdk As SipSdkDllWrapper, ByVal sourceLine As Integer)
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.SipSdk = SipSdk
        Me.SourceLine = sourceLine

        ' Display SIP lines
        Dim maxLines As Integer = SipSdk.MaxPhoneLines
        Dim i As Integer
        For i = 0 To maxLines - 1
            ' The row text is the line number, so the row at index 2 shows "2".
            Dim li As ListViewItem = Me.LvCallList.Items.Add(CType(i, String))

            Dim callState As SipSdkDll.ECallState = SipSdk.GetCallState(i)
            Dim callStateText As String = callState.ToString
            li.SubItems.Add(callStateText)

            li.SubItems.Add(String.Empty)
        Next

        Me.LvCallList.SelectedIndices.Add(0)
        UpdateTransferButton()
    End Sub

    Private Sub UpdateTransferButton()
        ' Transferring a call to its own line makes no sense, so source 2 with row 2 selected
        ' disables the button.
        If (DestinationLine = SourceLine) Then
            Me.BtnTransfer.Enabled = False
        Else
            Dim destCallState As SipSdkDll.ECallState = SipSdk.GetCallState(DestinationLine)
            If (destCallState = SipSdkDll.ECallState.SIPSDK_CallState_Free _
                Or destCallState = SipSdkDll.ECallState.SIPSDK_CallState_LocalHeld _
                Or destCallState = SipSdkDll.ECallState.SIPSDK_CallState_Inbound) Then
                Me.BtnTransfer.Enabled = True
            Else
                Me.BtnTransfer.Enabled = False
            End If
        End If
    End Sub


    Private Sub LvCallList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvCallList.SelectedIndexChanged
        UpdateTransferButton()
    End Sub

    Private Sub BtnTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTransfer.Click
        ' BtnTransfer has DialogResult OK, so the dialog closes after this call. RedirectCall moves
        ' the SDK's current line, so the source line is made current first.
        SipSdk.PhoneLine = SourceLine
        SipSdk.RedirectCall(DestinationLine)
    End Sub
End Class
