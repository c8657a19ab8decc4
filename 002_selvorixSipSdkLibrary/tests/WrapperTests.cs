/*
 * Exercises the SIP wrapper end to end against its engine with xUnit, and runs the tests one at a
 * time because several of them bind fixed loopback UDP ports. xUnit builds a new instance of the
 * class for each test, so each test gets a fresh wrapper tied to one WinForms control, and both
 * are disposed afterwards. Errors from the engine surface as SipSdkException, whose HResult
 * carries the engine code. Asynchronous results are awaited with WaitFor, which polls a condition
 * while pumping this thread's message queue.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;
using selvorix.SipSdkLibrary;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace selvorix.SipSdkLibrary.Tests
{
	public class WrapperTests : IDisposable
	{
		/// <summary>
		/// Created per test; its window handle is also passed straight to SipSdkDll.Create in the
		/// instance-ownership test.
		/// </summary>
		private readonly Control control = new Control();
		private readonly SipSdkDllWrapper sdk;

		public WrapperTests()
		{
			sdk = new SipSdkDllWrapper(control);
		}

		public void Dispose()
		{
			// The wrapper is disposed before the control it was bound to.
			sdk.Dispose();
			control.Dispose();
		}

		[Fact]
		public void FailingCallThrowsTheEngineCodeAndLastErrorSaysWhy()
		{
			var ex = Assert.Throws<SipSdkException>(() => sdk.PhoneLine = 99);
			Assert.Equal(SipSdkDll.E_INVALIDARG, ex.HResult);
			Assert.Contains("99", sdk.LastError);

			ex = Assert.Throws<SipSdkException>(() => sdk.SpeakerVolume = 101);
			Assert.Equal(SipSdkDll.E_INVALIDARG, ex.HResult);
			// A rejected set leaves the previous volume in place, here the starting value of 50.
			Assert.Equal(50, sdk.SpeakerVolume);
		}

		[Fact]
		public void SetLicenseKeyIsRefused()
		{
			var ex = Assert.Throws<SipSdkException>(() => sdk.SetLicenseKey("customer", "key"));
			Assert.Equal(SipSdkDll.E_INVALIDLICENSEKEY, ex.HResult);
		}

		[Fact]
		public void StoredConfigurationLoadsIntoANewInstance()
		{
			// These settings land in account 0. AddSipAccount then adds a second account, and once
			// account 1 is made active, the per-account settings that follow go to it.
			sdk.UserID = "alice";
			sdk.RegistrationProxy = "127.0.0.1";
			sdk.AddSipAccount();
			sdk.ActiveSipAccount = 1;
			sdk.UserID = "bob";
			sdk.Password = "secret";
			sdk.UDPPort = 5070;
			sdk.EchoTail = 120;
			sdk.DndEnabled = true;
			sdk.ForwardURI = "sip:carol@127.0.0.1";
			// Expects a default order of PCMU then PCMA. Moving index 1 to 0 gives PCMA, PCMU,
			// which the reloaded instance checks.
			sdk.SetAudioCodecIndex(1, 0);
			sdk.DeselectVoiceCodec(1);
			string path = Path.GetTempFileName();

			sdk.StoreConfiguration(path);
			using (var other = new SipSdkDllWrapper(control))
			{
				other.LoadConfiguration(path);
				// The account count and the active account survive the round trip, so account 1's
				// values are read first.
				Assert.Equal(2, other.SipAccountCount);
				Assert.Equal(1, other.ActiveSipAccount);
				Assert.Equal("bob", other.UserID);
				Assert.Equal("secret", other.Password);
				other.ActiveSipAccount = 0;
				Assert.Equal("alice", other.UserID);
				// Account 0 is found by a URI built from its user ID and proxy.
				Assert.Equal(0, other.GetSipAccountIndex("sip:alice@127.0.0.1"));
				Assert.Equal(5070, other.UDPPort);
				Assert.Equal(120, other.EchoTail);
				Assert.True(other.DndEnabled);
				Assert.Equal("sip:carol@127.0.0.1", other.ForwardURI);
				Assert.Equal("PCMA", other.GetVoiceCodecName(0));
				Assert.Equal("PCMU", other.GetVoiceCodecName(1));
				// A missing file fails with E_FAIL rather than leaving defaults silently.
				var ex = Assert.Throws<SipSdkException>(() => other.LoadConfiguration(path + ".missing"));
				Assert.Equal(SipSdkDll.E_FAIL, ex.HResult);
			}
			File.Delete(path);
		}

		[Fact]
		public void UrlHelpersSplitAUri()
		{
			// Combines a quoted display name, an explicit port and a parameter, so each helper
			// must skip the parts that are not its own.
			string url = "\"Bob\" <sip:bob@host:5070>;tag=1";
			Assert.Equal("Bob", sdk.URLGetDisplayName(url));
			Assert.Equal("bob", sdk.URLGetUserName(url));
			Assert.Equal("host", sdk.URLGetHost(url));
			Assert.Equal(5070, sdk.URLGetPort(url));
			Assert.Equal("bob@host", sdk.URLGetAOR(url));
			Assert.Equal("", sdk.URLGetDisplayName("bob@host"));
			// With no port in the URI, the SIP default of 5060 comes back.
			Assert.Equal(5060, sdk.URLGetPort("bob@host"));
			Assert.Equal("bob@host", sdk.URLGetAOR("sip:bob@host;transport=udp"));
			// A URI with an empty host is rejected as an invalid argument.
			var ex = Assert.Throws<SipSdkException>(() => sdk.URLGetHost("sip:bob@"));
			Assert.Equal(SipSdkDll.E_INVALIDARG, ex.HResult);
		}

		[Fact]
		public void LocalAddressesListThisMachine()
		{
			int count = sdk.LocalIPsCount;
			var addresses = new System.Collections.Generic.List<string>();
			for (int i = 0; i < count; i++)
			{
				addresses.Add(sdk.GetLocalIP(i));
			}
			Assert.Contains("127.0.0.1", addresses);
			// The loopback address is expected to sit on an adapter named "lo", looked up by the
			// same index.
			Assert.Equal("lo", sdk.GetNetworkAdapter(addresses.IndexOf("127.0.0.1")));
		}

		[Fact]
		public void SendPagerMessageReturnsTheAnswerOrATimeout()
		{
			sdk.UserID = "alice";
			sdk.RegistrationProxy = "127.0.0.1";
			sdk.UDPPort = 15240;
			sdk.Initialize("127.0.0.1");
			// Stands in for the remote phone and answers exactly one request.
			using (var peer = new UdpClient(new IPEndPoint(IPAddress.Loopback, 15340)))
			{
				var answer = Task.Run(() =>
				{
					var from = new IPEndPoint(IPAddress.Any, 0);
					string request = Encoding.ASCII.GetString(peer.Receive(ref from));
					// A SIP response must echo these headers from its request, or the sender
					// cannot match it to its transaction.
					string headers = string.Join("\r\n", Array.FindAll(request.Split(new[] { "\r\n" }, StringSplitOptions.None),
						l => l.StartsWith("Via:") || l.StartsWith("From:") || l.StartsWith("To:") || l.StartsWith("Call-ID:") || l.StartsWith("CSeq:")));
					byte[] reply = Encoding.ASCII.GetBytes("SIP/2.0 202 Accepted\r\n" + headers + "\r\nContent-Length: 0\r\n\r\n");
					peer.Send(reply, reply.Length, from);
					return request;
				});
				// The call blocks until a final answer and returns its status code and reason
				// phrase. The third argument becomes the Subject header, and the text becomes the
				// body after the blank line.
				Assert.Equal("202 Accepted", sdk.SendPagerMessage("sip:bob@127.0.0.1:15340", "hello", "greeting"));
				Assert.Contains("Subject: greeting", answer.Result);
				Assert.EndsWith("\r\n\r\nhello", answer.Result);

				// The peer task has already answered once, so this request goes unanswered and the
				// engine reports a timeout.
				Assert.Equal("408 Request Timeout", sdk.SendPagerMessage("sip:bob@127.0.0.1:15340", "anyone?", ""));
			}
			sdk.Shutdown();
			// After Shutdown, sending needs a new Initialize.
			var ex = Assert.Throws<SipSdkException>(() => sdk.SendPagerMessage("sip:bob@127.0.0.1:15340", "hello", ""));
			Assert.Equal(SipSdkDll.E_NOTINITIALIZED, ex.HResult);
		}

		[Fact]
		public void EventsStillArriveAfterAGarbageCollection()
		{
			// Made on a thread of its own, so that no stale stack slot of this one keeps the
			// delegates that the wrapper handed to the engine alive. The second wrapper replaces
			// them in SipSdkDll's static handler fields.
			SipSdkDllWrapper other = null;
			var maker = new System.Threading.Thread(() => other = new SipSdkDllWrapper(control));
			maker.Start();
			maker.Join();
			using (other)
			using (new SipSdkDllWrapper(control))
			{
				string sent = null;
				other.OnOutgoingSipRequestEvent += (message, address, port) => sent = message;
				// Collects anything left unreferenced before the engine fires its first event.
				GC.Collect();
				GC.WaitForPendingFinalizers();
				other.UserID = "alice";
				// Nothing listens on this proxy port; only the outgoing REGISTER, seen through the
				// event, is checked.
				other.RegistrationProxy = "127.0.0.1:15346";
				other.UDPPort = 15246;
				other.Initialize("127.0.0.1");
				other.Register();
				Assert.True(WaitFor(() => sent != null));
				Assert.StartsWith("REGISTER", sent);
				other.Shutdown();
			}
		}

		[Fact]
		public void AWrapperGivenAnInstanceLeavesItToItsCreator()
		{
			// The test owns this instance, so neither wrapper may destroy it; Destroy returning
			// S_OK shows it was still alive.
			IntPtr instance = SipSdkDll.Create(control.Handle);
			new SipSdkDllWrapper(instance, control).Dispose();
			using (var shared = new SipSdkDllWrapper(instance, control))
			{
				shared.UserID = "bob";
				Assert.Equal("bob", shared.UserID);
			}
			Assert.Equal(SipSdkDll.S_OK, SipSdkDll.Destroy(instance));
		}

		private static bool WaitFor(Func<bool> condition)
		{
			// The deadline is six seconds. The final check lets a condition that became true
			// during the last sleep still pass.
			DateTime until = DateTime.Now.AddSeconds(6);
			while (!condition() && DateTime.Now < until)
			{
				Application.DoEvents();
				System.Threading.Thread.Sleep(10);
			}
			return condition();
		}

		private static string WriteTone()
		{
			string path = Path.GetTempFileName();
			using (var w = new BinaryWriter(File.Create(path)))
			{
				int count = 16000;
				// Builds a 44-byte header for one second of 16 kHz mono 16-bit PCM. The RIFF size
				// is 36 + 32000, the byte rate is 16000 × 2 = 32000, and the block align is 2.
				w.Write("RIFF".ToCharArray()); w.Write(36 + 2 * count); w.Write("WAVEfmt ".ToCharArray());
				w.Write(16); w.Write((short)1); w.Write((short)1); w.Write(16000); w.Write(32000);
				w.Write((short)2); w.Write((short)16); w.Write("data".ToCharArray()); w.Write(2 * count);
				// A 440 Hz sine wave with peak amplitude 16000.
				for (int i = 0; i < count; i++) w.Write((short)(16000 * Math.Sin(2 * Math.PI * 440 * i / 16000)));
			}
			return path;
		}

		[Theory]
		[InlineData(0, "PCMU")]
		[InlineData(1, "PCMA")]
		public void TwoPhonesCarryPlayedAudioIntoARecording(int codec, string name)
		{
			using (var bob = new SipSdkDllWrapper(control))
			{
				sdk.UserID = "alice";
				// Offsetting by 2 × codec gives ports 15242/15342 or 15244/15344, so each theory
				// case uses its own ports.
				sdk.UDPPort = 15242 + 2 * codec;
				sdk.Initialize("127.0.0.1");
				// With a single codec offered, negotiation has to pick it, which the name check
				// confirms.
				sdk.DeselectAllVoiceCodecs();
				sdk.SelectVoiceCodec(codec);
				bob.UserID = "bob";
				bob.UDPPort = 15342 + 2 * codec;
				bob.RtpPortStart = 31000;
				bob.Initialize("127.0.0.1");
				// Bob answers every incoming call at once.
				bob.OnConnectingLineEvent += (from, local, line) => bob.AcceptCall();

				// Dials bob's port directly, with no registrar involved.
				sdk.Connect("bob@127.0.0.1:" + bob.UDPPort);
				Assert.True(WaitFor(() => sdk.GetCallState(0) == SipSdkDll.ECallState.SIPSDK_CallState_Connected));
				Assert.Equal(name, sdk.GetNegotiatedCodecName(0));
				string record = Path.GetTempFileName();
				bob.StartRecording(record);
				sdk.StartPlaying(WriteTone());
				Assert.True(WaitFor(() => !sdk.IsPlaying));
				bob.StopRecording();

				byte[] wav = File.ReadAllBytes(record);
				int peak = 0;
				// Skips the 44-byte header and scans the 16-bit samples. A peak of 15000 to 17000
				// means the tone's amplitude of 16000 survived the codec and the call.
				for (int i = 44; i + 1 < wav.Length; i += 2) peak = Math.Max(peak, Math.Abs((int)BitConverter.ToInt16(wav, i)));
				Assert.InRange(peak, 15000, 17000);
				bob.Shutdown();
				sdk.Shutdown();
			}
		}
	}
}
