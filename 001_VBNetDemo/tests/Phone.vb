Imports System.Reflection
Imports selvorix.SipSdkLibrary
Imports VBNetDemo

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's own main window (My.Forms.MainForm) as a user does, and notes every
''' message box that the program shows, closing it so that a test never hangs on one.
''' </summary>
Friend Class Phone
    Implements IDisposable

    Friend ReadOnly Form As MainForm
    Friend ReadOnly MessageBoxes As New List(Of String)
    Friend ReadOnly StatusHistory As New List(Of String)
    Private ReadOnly Watcher As New Timer With {.Interval = 50}
    Private ReadOnly BoxWatcher As New Timer With {.Interval = 50}
    Private DialogHandlers As New Dictionary(Of Type, Action(Of Form))

    Friend Shared ReadOnly Property Settings As Global.VBNetDemo.My.MySettings
        Get
            Return Global.VBNetDemo.My.MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' Settings of an account at 127.0.0.1 on the given listen port, so that the account dialog
    ''' does not open at start.
    ''' </summary>
    Friend Shared Sub SetAccount(ByVal userID As String, ByVal listenPort As Integer)
        Settings.Reset()
        Settings.UserID = userID
        Settings.LoginID = userID
        Settings.Password = "secret"
        Settings.SIPProxy = "127.0.0.1"
        Settings.ListenIP = "127.0.0.1"
        Settings.ListenPort = listenPort.ToString
    End Sub

    Friend Sub New(Optional ByVal onStartDialog As Action(Of AccountSettingsForm) = Nothing)
        AddHandler Watcher.Tick, AddressOf WatchDialogs
        AddHandler BoxWatcher.Tick, AddressOf WatchMessageBoxes
        Watcher.Start()
        BoxWatcher.Start()
        If onStartDialog IsNot Nothing Then OnDialog(onStartDialog)
        Form = Global.VBNetDemo.My.MyProject.Forms.MainForm
        AddHandler Form.TsslStatus.TextChanged, Sub() StatusHistory.Add(Form.TsslStatus.Text)
        Form.Show()
        Pump()
    End Sub

    Friend ReadOnly Property Sdk As SipSdkDllWrapper
        Get
            Return CType(GetType(MainForm).GetField("SipSdk", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), SipSdkDllWrapper)
        End Get
    End Property

    Friend ReadOnly Property Status As String
        Get
            Return Form.TsslStatus.Text
        End Get
    End Property

    Friend Function LineText(ByVal lineNo As Integer, ByVal column As ColumnHeader) As String
        Return Form.LvIncomingCalls.Items(lineNo).SubItems(column.DisplayIndex).Text
    End Function

    ''' <summary>
    ''' Runs handler on the next dialog of type T that opens, inside its modal loop.
    ''' </summary>
    Friend Sub OnDialog(Of T As Form)(ByVal handler As Action(Of T))
        DialogHandlers(GetType(T)) = Sub(f) handler(CType(f, T))
    End Sub

    Private Sub WatchDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Visible AndAlso DialogHandlers.ContainsKey(f.GetType) Then
                Dim handler As Action(Of Form) = DialogHandlers(f.GetType)
                DialogHandlers.Remove(f.GetType)
                handler(f)
            End If
        Next
    End Sub

    Private Sub WatchMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Visible AndAlso f.GetType.Name = "MessageBoxForm" Then
                Dim field As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                MessageBoxes.Add(If(field Is Nothing, f.Text, CStr(field.GetValue(f))))
                f.Close()
            End If
        Next
    End Sub

    Friend Shared Sub Pump()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Pumps the message loop until condition holds or the time runs out.
    ''' </summary>
    Friend Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 6000) As Boolean
        Dim until As Date = Date.Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(10)
        Loop While Date.Now < until
        Return condition()
    End Function

    ''' <summary>
    ''' Dials the peer as bob on the current line and lets it answer with PCMA; returns the INVITE.
    ''' </summary>
    Friend Function ConnectCall(ByVal peer As SipPeer, Optional ByVal peerRtpPort As Integer = 15400) As SipText
        Form.TbSipUri.Text = peer.Uri("bob")
        Form.BtnDial.PerformClick()
        Dim invite As SipText = peer.WaitFor("INVITE")
        peer.Reply(invite, 200, "OK", "", SipPeer.Sdp(peerRtpPort, "8 0"))
        Dim lineNo As Integer = Sdk.PhoneLine
        Assert.True(WaitFor(Function() LineText(lineNo, Form.ChStatus) = "Connected"))
        Assert.NotNull(peer.WaitFor("ACK"))
        Return invite
    End Function

    ''' <summary>
    ''' Moves a volume bar as a user's drag does: setting Value alone raises no Scroll.
    ''' </summary>
    Friend Shared Sub Scroll(ByVal bar As TrackBar, ByVal value As Integer)
        bar.Value = value
        GetType(TrackBar).GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, {EventArgs.Empty})
    End Sub

    Friend Sub Initialize()
        Form.InitializeToolStripMenuItem.PerformClick()
        Pump()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If SipSdkDllWrapper.IsUsable(Sdk) Then
            Form.ShutdownToolStripMenuItem.PerformClick()
        End If
        Form.Close()
        Pump()
        Watcher.Dispose()
        BoxWatcher.Dispose()
    End Sub
End Class
