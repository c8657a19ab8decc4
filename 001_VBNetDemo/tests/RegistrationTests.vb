Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports selvorix.SipSdkLibrary
Imports VBNetDemo

Public Class RegistrationTests

    ''' <summary>
    ''' Returns the MD5 digest of the ASCII bytes as 32 lowercase hex digits, the form HTTP Digest
    ''' authentication uses for each hash step.
    ''' </summary>
    Private Shared Function Md5Hex(ByVal text As String) As String
        Using md5 As MD5 = MD5.Create()
            Return String.Concat(md5.ComputeHash(Encoding.ASCII.GetBytes(text)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    ''' <summary>
    ''' Points the phone's account at a registrar socket on the loopback address; each test takes
    ''' its own port pair so sockets from different tests do not collide.
    ''' </summary>
    Private Shared Sub SetRegistrar(ByVal phonePort As Integer, ByVal registrarPort As Integer)
        Phone.SetAccount("alice", phonePort)
        Phone.Settings.SIPProxy = "127.0.0.1:" & registrarPort
    End Sub

    <Fact>
    Public Sub AutoRegisterAnswersTheDigestChallengeAndUnregisterFollows()
        SetRegistrar(15200, 15300)
        Phone.Settings.AutoRegister = True
        Using registrar As New SipPeer(15300), phone As New Phone()
            phone.Initialize()
            Dim first As SipText = registrar.WaitFor("REGISTER")
            Assert.Equal("3600", first.Header("Expires"))
            registrar.Reply(first, 401, "Unauthorized", "WWW-Authenticate: Digest realm=""127.0.0.1"", nonce=""abc""" & vbCrLf)
            Dim second As SipText = registrar.WaitFor("REGISTER")
            ' Digest without qop is MD5(HA1:nonce:HA2), where HA1 = MD5(user:realm:password) with
            ' password secret and HA2 = MD5(method:request URI); the retried REGISTER must carry
            ' exactly this value.
            Dim expected As String = Md5Hex(Md5Hex("alice:127.0.0.1:secret") & ":abc:" & Md5Hex("REGISTER:sip:127.0.0.1:15300"))
            Assert.Contains("response=""" & expected & """", second.Header("Authorization"))
            registrar.Reply(second, 200, "OK")
            Assert.True(Phone.WaitFor(Function() phone.Status.StartsWith("Successfully registered")))
            Assert.Equal("Successfully registered sip:alice@127.0.0.1:15300 (0)", phone.Status)

            ' Unregistering sends another REGISTER to the same registrar, this time with Expires
            ' 0, which removes the binding.
            phone.Form.UnregisterToolStripMenuItem.PerformClick()
            Dim unregister As SipText = registrar.WaitFor("REGISTER")
            Assert.Equal("0", unregister.Header("Expires"))
            registrar.Reply(unregister, 200, "OK")
            Assert.True(Phone.WaitFor(Function() phone.Status.StartsWith("Successfully un-registered sip:alice@")))
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordAndNoRegistrarFailTheRegistration()
        SetRegistrar(15202, 15302)
        Using registrar As New SipPeer(15302), phone As New Phone()
            phone.Initialize()
            phone.Form.RegisterToolStripMenuItem.PerformClick()
            ' The first attempt and the retry are both challenged, with fresh nonces n1 and n2, so
            ' the credentials never succeed and the phone must report the 401.
            For attempt As Integer = 1 To 2
                Dim request As SipText = registrar.WaitFor("REGISTER")
                registrar.Reply(request, 401, "Unauthorized", "WWW-Authenticate: Digest realm=""127.0.0.1"", nonce=""n" & attempt & """" & vbCrLf)
            Next
            Assert.True(Phone.WaitFor(Function() phone.Status.StartsWith("Failed to register")))
            Assert.StartsWith("Failed to register: 401: Unauthorized sip:alice@127.0.0.1:15302", phone.Status)

            ' Closing the registrar socket leaves the next REGISTER unanswered, so the phone's own
            ' transaction timeout has to produce the 408; the wait allows 8000 ms for it.
            registrar.Dispose()
            phone.Form.RegisterToolStripMenuItem.PerformClick()
            Assert.True(Phone.WaitFor(Function() phone.Status.StartsWith("Failed to register: 408"), 8000))
            Assert.StartsWith("Failed to register: 408: Request Timeout", phone.Status)
        End Using
    End Sub

    <Fact>
    Public Sub StunBindingIsObtainedOrFails()
        Phone.SetAccount("alice", 15204)
        Phone.Settings.NatServer = "127.0.0.1"
        Phone.Settings.NatPort = "15304"
        Using stun As New UdpClient(New IPEndPoint(IPAddress.Loopback, 15304)), phone As New Phone()
            phone.Initialize()
            Dim request As Byte() = Nothing
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Assert.True(Phone.WaitFor(Function()
                                          ' Each pump polls the socket; Receive fills from with
                                          ' the phone's address, and the answer is later sent back
                                          ' to that address.
                                          If stun.Available > 0 Then request = stun.Receive(from)
                                          Return request IsNot Nothing
                                      End Function))
            ' A Binding Request is a bare 20-byte STUN header whose first two bytes give message
            ' type 0x0001.
            Assert.Equal(20, request.Length)
            Assert.Equal({0, 1}, request.Take(2).ToArray())
            ' Copying the request keeps its transaction ID, and changing the type to 0x0101 turns
            ' it into a Binding Success Response that the phone can match to its request.
            Dim answer As Byte() = request.ToArray()
            answer(0) = 1
            answer(1) = 1
            stun.Send(answer, answer.Length, from)
            Assert.True(Phone.WaitFor(Function() phone.Status = "STUN binding has been obtained successfully 127.0.0.1"))

            ' Pressing OK in the account dialog starts a new binding request; nothing answers it
            ' this time, so it must fail within 5000 ms.
            phone.OnDialog(Of AccountSettingsForm)(Sub(dlg) dlg.BtnOK.PerformClick())
            phone.Form.SIPAccountToolStripMenuItem.PerformClick()
            Assert.StartsWith("Obtaining STUN binding... 127.0.0.1", phone.Status)
            Assert.True(Phone.WaitFor(Function() phone.Status = "Failed to obtain STUN binding 127.0.0.1", 5000))
            Assert.Empty(phone.MessageBoxes)
        End Using
    End Sub

End Class
