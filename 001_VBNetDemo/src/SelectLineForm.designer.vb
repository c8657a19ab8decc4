<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectLineForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtnTransfer = New System.Windows.Forms.Button
        Me.LvCallList = New System.Windows.Forms.ListView
        Me.ChLineNumber = New System.Windows.Forms.ColumnHeader
        Me.ChStatus = New System.Windows.Forms.ColumnHeader
        Me.ChRemoteURI = New System.Windows.Forms.ColumnHeader
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'BtnTransfer
        '
        Me.BtnTransfer.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnTransfer.Location = New System.Drawing.Point(183, 158)
        Me.BtnTransfer.Name = "BtnTransfer"
        Me.BtnTransfer.Size = New System.Drawing.Size(75, 23)
        Me.BtnTransfer.TabIndex = 1
        Me.BtnTransfer.Text = "Transfer"
        Me.BtnTransfer.UseVisualStyleBackColor = True
        '
        'LvCallList
        '
        Me.LvCallList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ChLineNumber, Me.ChStatus, Me.ChRemoteURI})
        Me.LvCallList.FullRowSelect = True
        Me.LvCallList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LvCallList.HideSelection = False
        Me.LvCallList.Location = New System.Drawing.Point(12, 12)
        Me.LvCallList.MultiSelect = False
        Me.LvCallList.Name = "LvCallList"
        Me.LvCallList.Size = New System.Drawing.Size(327, 140)
        Me.LvCallList.TabIndex = 24
        Me.LvCallList.UseCompatibleStateImageBehavior = False
        Me.LvCallList.View = System.Windows.Forms.View.Details
        '
        'ChLineNumber
        '
        Me.ChLineNumber.Text = "#"
        Me.ChLineNumber.Width = 19
        '
        'ChStatus
        '
        Me.ChStatus.Text = "Status"
        Me.ChStatus.Width = 80
        '
        'ChRemoteURI
        '
        Me.ChRemoteURI.Text = "Remote URI"
        Me.ChRemoteURI.Width = 170
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(264, 158)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 25
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'SelectLineForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(351, 193)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.LvCallList)
        Me.Controls.Add(Me.BtnTransfer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectLineForm"
        Me.Text = "Select destination line"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtnTransfer As System.Windows.Forms.Button
    Friend WithEvents LvCallList As System.Windows.Forms.ListView
    Friend WithEvents ChLineNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents ChStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents ChRemoteURI As System.Windows.Forms.ColumnHeader
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
End Class
