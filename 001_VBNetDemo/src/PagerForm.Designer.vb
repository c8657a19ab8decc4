<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PagerForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblDestinationURI = New System.Windows.Forms.Label()
        Me.TbDestinationURI = New System.Windows.Forms.TextBox()
        Me.TbConversation = New System.Windows.Forms.TextBox()
        Me.TbMessage = New System.Windows.Forms.TextBox()
        Me.BtnSend = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblDestinationURI
        '
        Me.LblDestinationURI.AutoSize = True
        Me.LblDestinationURI.Location = New System.Drawing.Point(12, 15)
        Me.LblDestinationURI.Name = "LblDestinationURI"
        Me.LblDestinationURI.Size = New System.Drawing.Size(29, 13)
        Me.LblDestinationURI.TabIndex = 0
        Me.LblDestinationURI.Text = "URI:"
        '
        'TbDestinationURI
        '
        Me.TbDestinationURI.Location = New System.Drawing.Point(47, 12)
        Me.TbDestinationURI.Name = "TbDestinationURI"
        Me.TbDestinationURI.ReadOnly = True
        Me.TbDestinationURI.Size = New System.Drawing.Size(277, 20)
        Me.TbDestinationURI.TabIndex = 1
        '
        'TbConversation
        '
        Me.TbConversation.Location = New System.Drawing.Point(12, 38)
        Me.TbConversation.Multiline = True
        Me.TbConversation.Name = "TbConversation"
        Me.TbConversation.ReadOnly = True
        Me.TbConversation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TbConversation.Size = New System.Drawing.Size(312, 160)
        Me.TbConversation.TabIndex = 2
        '
        'TbMessage
        '
        Me.TbMessage.Location = New System.Drawing.Point(12, 206)
        Me.TbMessage.Name = "TbMessage"
        Me.TbMessage.Size = New System.Drawing.Size(231, 20)
        Me.TbMessage.TabIndex = 3
        '
        'BtnSend
        '
        Me.BtnSend.Location = New System.Drawing.Point(249, 204)
        Me.BtnSend.Name = "BtnSend"
        Me.BtnSend.Size = New System.Drawing.Size(75, 23)
        Me.BtnSend.TabIndex = 4
        Me.BtnSend.Text = "Send"
        Me.BtnSend.UseVisualStyleBackColor = True
        '
        'PagerForm
        '
        Me.AcceptButton = Me.BtnSend
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(336, 238)
        Me.Controls.Add(Me.BtnSend)
        Me.Controls.Add(Me.TbMessage)
        Me.Controls.Add(Me.TbConversation)
        Me.Controls.Add(Me.TbDestinationURI)
        Me.Controls.Add(Me.LblDestinationURI)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "PagerForm"
        Me.ShowIcon = False
        Me.Text = "Pager"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblDestinationURI As System.Windows.Forms.Label
    Friend WithEvents TbDestinationURI As System.Windows.Forms.TextBox
    Friend WithEvents TbConversation As System.Windows.Forms.TextBox
    Friend WithEvents TbMessage As System.Windows.Forms.TextBox
    Friend WithEvents BtnSend As System.Windows.Forms.Button
End Class
