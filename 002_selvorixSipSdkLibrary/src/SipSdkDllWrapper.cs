using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace selvorix.SipSdkLibrary
{
	/// <summary>
	/// SipSdkDllWrapper is a wrapper class for the SipSdkDll.dll. It hides the
	/// C-style functions (DllImports) and provides a Properties and Functions to access
	/// the SipSdkDll.dll.
	/// </summary>
	/// <remarks>
	/// An instance of this class is needed to access the SipSdkDll.dll.
	/// Events raised by the DLL are marshaled to the thread of the given control.
	///	</remarks>
	public class SipSdkDllWrapper : IDisposable
	{
		// events
		/// <summary>
		/// This field and those below hold the application's subscribers, added through the
		/// matching events further down. Each stays null until the first subscription and returns
		/// to null when the last handler is removed. They are not the delegates handed to the DLL
		/// in SetupEventHandlers.
		/// </summary>
		private SipSdkDll.OnStunSuccess onStunSuccessDelegate;
		private SipSdkDll.OnStunFailure onStunFailureDelegate;

		private SipSdkDll.OnRegistered			onRegisteredDelegate;
		private SipSdkDll.OnUnregistered		onUnregisteredDelegate;
		private SipSdkDll.OnRegisterFailed		onRegisterFailedDelegate;

		private SipSdkDll.OnAlerting			onAlertingDelegate;
		private SipSdkDll.OnConnectingLine		onConnectingLineDelegate;
		private SipSdkDll.OnTerminatedLine		onTerminatedLineDelegate;
		private SipSdkDll.OnConnectedLine		onConnectedLineDelegate;
		private SipSdkDll.OnHoldLine			onHoldLineDelegate;
		private SipSdkDll.OnRemoteHoldLine		onRemoteHoldLineDelegate;
		private SipSdkDll.OnRedirectSuccess		onRedirectSuccessDelegate;
		private SipSdkDll.OnRedirectFailure		onRedirectFailureDelegate;

		private SipSdkDll.OnDtmfDetected		onDtmfDetectedDelegate;
		private SipSdkDll.OnPlayfileStop		onPlayfileStopDelegate;

		private SipSdkDll.OnPIMIncomingMessage	onPIMIncomingMessageDelegate;

		private SipSdkDll.OnLocalMediaStarted	onLocalMediaStartedDelegate;
		private SipSdkDll.OnLocalMediaStoped	onLocalMediaStopedDelegate;
		private SipSdkDll.OnRemoteMediaStarted	onRemoteMediaStartedDelegate;
		private SipSdkDll.OnRemoteMediaStoped	onRemoteMediaStopedDelegate;

		private SipSdkDll.OnPostPagerMessageResult onPostPagerMessageResultDelegate;

		private SipSdkDll.OnOutgoingSipRequest		onOutgoingSipRequestDelegate;
		private SipSdkDll.OnOutgoingSipResponse		onOutgoingSipResponseDelegate;
		private SipSdkDll.OnIncomingSipRequest		onIncomingSipRequestDelegate;
		private SipSdkDll.OnIncomingSipResponse		onIncomingSipResponseDelegate;

		// member variables
		private IntPtr _pInstance;
		/// <summary>
		/// Every event is marshaled to the thread that owns this control's handle. Once that handle
		/// is gone, InvokeRequired reports false and handlers run directly on the DLL's thread. The
		/// control should therefore keep its handle for as long as the DLL can raise events.
		/// </summary>
		private Control _control;
		/// <summary>
		/// True when this wrapper created the DLL instance, and so destroys it. A wrapper given an
		/// existing instance leaves that to the one that created it.
		/// </summary>
		private bool _ownsInstance;
		/// <summary>
		/// The delegates handed to the DLL in SetupEventHandlers. The DLL holds only their function
		/// pointers, so they are kept here for as long as this wrapper lives, or the garbage
		/// collector would free them while the DLL can still call them.
		/// </summary>
		private readonly System.Collections.Generic.List<Delegate> _dllHandlers = new System.Collections.Generic.List<Delegate>();

		/// <summary>
		/// Creates an instance of the SipSdkDll (by calling SipSdkCreate())
		/// </summary>
		/// <param name="control">The Windows Forms control that the wrapper class firs events to. This forwarded etc</param>
		public SipSdkDllWrapper(Control control)
		{
			// _control is assigned before the handlers are registered, because a dispatcher can
			// run as soon as SetupEventHandlers has attached it, and it reads _control.
			_control = control;
			// Reading control.Handle creates the window handle on the calling thread if it does
			// not exist yet. This constructor should therefore run on the thread that owns the
			// control, which then receives every event. A null control throws here, before any DLL
			// instance is created.
			_pInstance = SipSdkDll.Create(control.Handle);
			_ownsInstance = true;
			// Must come after Create, since the handlers are registered on _pInstance.
			SetupEventHandlers();
		}

		/// <summary>
		/// This constructor creates an SipSdkDllWrapper class with an existing SipSdk instance. This allows
		/// you to create multiple connections to the same DLL instance for example on different controls.
		/// </summary>
		/// <param name="pInstance">instance pointer</param>
		/// <param name="control">The Windows Forms control that the wrapper class firs events to. This forwarded etc</param>
		public SipSdkDllWrapper(IntPtr pInstance, Control control)
		{
			// Unlike the other constructor, this one does not read control.Handle. If the
			// control's handle has not been created yet, InvokeRequired reports false and events
			// run on whatever thread the DLL uses.
			_control = control;
			// The pointer is adopted as is, but not owned: Dispose and the finalizer of this
			// wrapper leave the instance alive for the wrapper that created it, which destroys it.
			_pInstance = pInstance;
			// This wrapper's dispatchers are registered on the given instance as well. What
			// becomes of handlers another wrapper set on the same instance is up to the DLL.
			SetupEventHandlers();
		}

		#region Functions
		/// <summary>
		/// Starts a phone instance for the Local IP address - "" means all local IP addresses
		/// Could be used in the future to listen for different SIP Accounts for different local IP addresses (virtual hosting)
		/// </summary>
		/// <param name="szListenIP">The local IP address, read property LocalIP to get a list of valid values, "" means all local IP addresses</param>
		/// <returns></returns>
		public void Initialize(string szListenIP)
		{
			int res = SipSdkDll.Initialize(_pInstance, szListenIP);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Shuts down the phone instance
		/// </summary>
		/// <returns></returns>
		public void Shutdown()
		{
			// The result of Shutdown is never passed to SipSdkException.Check. This method reports
			// nothing back, even when the DLL returns an error code.
			SipSdkDll.Shutdown(_pInstance);
		}

		/// <summary>
		/// Starts a REGISTER transaction too register this SIP Account at the Registrar.
		/// The Account must have a valid Registrar URI.
		/// </summary>
		/// <returns></returns>
		public void Register()
		{
			int res = SipSdkDll.Register(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Starts a Un-REGISTER transaction too unregister this SIP Account at the Registrar.
		/// The Account must have a valid Registrar URI.
		/// </summary>
		/// <returns></returns>
		public void UnRegister()
		{
			int res = SipSdkDll.UnRegister(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Connects the phone line to a remote URI. So starts a outgoing call
		/// This function automatically allocates a new phone line.
		/// The Account must be Registered with the Registrar.
		/// </summary>
		/// <param name="szRemoteURI">The destination URI to connect with</param>
		/// <returns></returns>
		public void Connect(string szRemoteURI)
		{
			int res = SipSdkDll.Connect(_pInstance, szRemoteURI);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Disconnects the connection for the current phone line. 
		/// The function terminates a outgoing, incoming or pending CALL.
		/// </summary>
		/// <returns></returns>
		public void Disconnect()
		{
			int res = SipSdkDll.Disconnect(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Accepts an incoming call.
		/// The function sets the call state to accepted for the
		/// current phone line. It has to be used after a new incoming
		/// call was signaled with the eStateAlerting event.  
		/// </summary>
		/// <returns></returns>
		public void AcceptCall()
		{
			int res = SipSdkDll.AcceptCall(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Transfer an existing call to a new destination. The URI specified by the destination
		/// string will get the call instead of the current communication partner. The connection
		/// will be disconnected after a successful transfer.
		/// </summary>
		/// <param name="szDestinationURI">The URI of the new destination</param>
		/// <returns></returns>
		public void TransferCall(string szDestinationURI)
		{
			int res = SipSdkDll.TransferCall(_pInstance, szDestinationURI);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Redirects an incoming call. The incoming call will be redirected (moved) to the
		/// given phone line. This function is only called internally because it handles
		/// several things automagical for you.
		/// <para>
		/// Detailed description:
		/// That means it creates the destination line, sets the Sip Account up and copies the media
		/// description of the source line. To use this function you need to use the AcceptCall() function first.
		/// Call this function from the OnAlerting() event and return ERR_SKYLINE_RESULT_ALREADY_ACCEPTED from it. 
		/// This tells the DLL that you managed this incoming call and it doesn't need to create own media system
		/// for it. That gives you the possibility to redirect (move) the call to another phone line. Call this 
		/// function when the call is accepted, this accepts the destination phone line and switches the media to
		/// it. From that moment the source phone line isn't used for media processing. SO you have to terminate this one by
		/// calling Disconnect() or send a BLOCKING BYE to it to disconnect it. Please read about SIP BYE and SIP Session Timer
		/// to understand that.
		/// </para> 
		/// </summary>
		/// <param name="nDestinationLine">The line to move the connection to</param>
		/// <returns></returns>
		public void RedirectCall(int nDestinationLine)
		{
			int res = SipSdkDll.RedirectCall(_pInstance, nDestinationLine);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Puts the call on hold.
		/// Switches the call to the hold state for the
		/// current phone line. Sends a RE-INVITE with sendonly media attribute set.
		/// </summary>
		/// <returns></returns>
		public void Hold()
		{
			int res = SipSdkDll.Hold(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Takes the call of hold
		/// Switches the call from the Hold State back to the connected State for the
		/// current phone line. Sends a RE-INVITE with sendrcv media attribute set.
		/// </summary>
		/// <returns></returns>
		public void Unhold()
		{
			int res = SipSdkDll.Unhold(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Enables the KeepAlive functionality of the STUN library and sets the interval in seconds to use.
		/// This is required for the STUN NAT detection functionality.
		/// </summary>
		/// <returns></returns>
		public void EnableKeepAlive(int nSeconds)
		{
			int res = SipSdkDll.EnableKeepAlive(_pInstance, nSeconds);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Disables the KeepAlive functionality of the STUN library.
		/// </summary>
		/// <returns></returns>
		public void DisableKeepAlive()
		{
			int res = SipSdkDll.DisableKeepAlive(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Enables the STUN functionality and sets the server host name and port to use.
		/// This is required for the STUN NAT detection functionality.
		/// Use before calling Initialize.
		/// </summary>
		/// <param name="szServer">The host name or IP address of the Stun Server to use for the detection</param>
		/// <param name="nPort">The port to use when sending binding requests.</param>
		/// <returns></returns>
		public void EnableSTUN(string szServer, int nPort)
		{
			int res = SipSdkDll.EnableSTUN(_pInstance, szServer, nPort);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Disables the STUN interface and doesn't use the STUN library.
		/// </summary>
		/// <returns></returns>
		public void DisableSTUN()
		{
			int res = SipSdkDll.DisableSTUN(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Enables the TURN functionality and sets the server host name and port to use.
		/// This is an alternative to STUN for NAT traversal.
		/// Use before calling Initialize.
		/// <para> See http://tools.ietf.org/html/draft-ietf-behave-turn-16</para>
		/// </summary>
		/// <param name="szServer">The host name or IP address of the Stun Server to use for the detection</param>
		/// <param name="nPort">The port to use when sending binding requests.</param>
		/// <param name="szUsername">Username for authentication.</param>
		/// <param name="szPassword">Password for the user Username speicified before.</param>
		/// <returns></returns>
		public void EnableTURN(string szServer, int nPort, string szUsername, string szPassword)
		{
			int res = SipSdkDll.EnableTURN(_pInstance, szServer, nPort, szUsername, szPassword);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Disables the TURN interface and doesn't use the SipSdkDll library.
		/// </summary>
		/// <returns></returns>
		public void DisableTURN()
		{
			int res = SipSdkDll.DisableTURN(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Sends a DTMF-Signal for the active phone line.
		/// The DTMF-Signal is sent via telephone-event RTP payload type in the actual RTP session or in the INFO message.
		/// </summary>
		/// <param name="szDigit">Sends this DTMF digit to the active phone line. 
		/// <para>The Signal can be 0-9, A - D, * or #.</para></param>
		/// <returns></returns>
		public void SendDTMF(string szDigit)
		{
			int res = SipSdkDll.SendDTMF(_pInstance, szDigit);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Starts playing the given file for the active phone line. 
		/// The file format can be {16/22.05/44.1 kHz, PCM, 16-bit mono} or
		/// {every sample rate, PCM, 16-bit mono} which is automatically converted
		/// to 16-kHz PCM file.
		/// </summary>
		/// <param name="szFileName">The .wav file to play for the active phone line. If the 
		/// file doesn't exist the fallback is the file in the class member szRingtoneFile sepcified by default.</param>
		/// <returns></returns>
		public void StartPlaying(string szFileName)
		{
			int res = SipSdkDll.StartPlaying(_pInstance, szFileName);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Starts playing the given file for the given line. 
		/// The file format can be {16/22.05/44.1 kHz, PCM, 16-bit mono} or
		/// {every sample rate, PCM, 16-bit mono} which is automatically Converted
		/// to 16-kHz PCM file.
		/// </summary>
		/// <param name="szFileName">The .wav file to play for the this line. If the 
		/// file doesn't exist the actual playing is stopped.</param>
		/// <param name="nLineNo">The line to play the file to.</param>
		/// <returns></returns>
		public void StartPlayingAtLine(string szFileName, int nLineNo)
		{
			int res = SipSdkDll.StartPlayingAtLine(_pInstance, szFileName, nLineNo);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Stop playing the previously selected .wav file on the active phone line.
		/// </summary>
		/// <returns></returns>
		public void StopPlaying()
		{
			int res = SipSdkDll.StopPlaying(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Stops playing the previously selected .wav file for the given phone line
		/// </summary>
		/// <param name="nLineNo">The line to stop playing on</param>
		/// <returns></returns>
		public void StopPlayingAtLine(int nLineNo)
		{
			int res = SipSdkDll.StopPlayingAtLine(_pInstance, nLineNo);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Starts the recording of the remote source on the current line.
		/// </summary>
		/// <param name="szFileName">The wave file to record to. The recording ends with the call on the line.
		/// You can stop recording before the calls ends by calling StopRecording.
		/// <para>The format of the recording is 16-bit, mono, 8KHz PCM.</para></param>
		/// <returns></returns>
		public void StartRecording(string szFileName)
		{
			int res = SipSdkDll.StartRecording(_pInstance, szFileName);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Stops the Recording of remote source on the current line.
		/// </summary>
		/// <returns></returns>
		public void StopRecording()
		{
			int res = SipSdkDll.StopRecording(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Returns the name of the choosen output audio device.
		/// </summary>
		/// <param name="nIndex">The index of the device to get the Name for. Use OutDevNum property to get the number of available output devices.</param>
		/// <returns>A string containing the device name.</returns>
		public string GetOutDevName(int nIndex)
		{
			string sRet;
			int res = SipSdkDll.GetOutDevName(_pInstance, nIndex, out sRet);
			SipSdkException.Check(res);
			return sRet;

		}

		/// <summary>
		/// Returns the name of the audio device used for input (microphone/speaker).
		/// </summary>
		/// <param name="nIndex">The index of the device to get the Name for. Use InDevNum property to get the number of available input devices.</param>
		/// <returns>A string containing the device name.</returns>
		public string GetInDevName(int nIndex)
		{
			string sRet;
			int res = SipSdkDll.GetInDevName(_pInstance, nIndex, out sRet);
			SipSdkException.Check(res);
			return sRet;
		}

		/// <summary>
		/// Sets the license key that allows you to use a SIP account.
		/// </summary>
		/// <param name="szCustomerID">Your customer ID key.</param>
		/// <param name="szLicenseKey">Your license key.</param>
		public void SetLicenseKey(string szCustomerID, string szLicenseKey)
		{
			int res = SipSdkDll.SetLicenseKey(_pInstance, szCustomerID, szLicenseKey);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Sends a SIP MESSAGE request (page mode) with a subject header.
		/// </summary>
		/// <param name="szDestinationURI">Contains the message destination URI, e.g. "sip:user@host.example:5060". </param>
		/// <param name="szMessageText">Contains a text, e.g. "Hello World". </param>
		/// <param name="szSubject">Contains a subject text, e.g. "Very Important Message". </param>
		/// <see cref="SendPagerMessage(string, string, string)"/>
		public void PostPagerMessage(string szDestinationURI, string szMessageText, string szSubject)
		{
			int res = SipSdkDll.PostPagerMessage(_pInstance, szDestinationURI, szMessageText, szSubject);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Sends a SIP MESSAGE request (page mode) with a subject header.
		/// </summary>
		/// <param name="szDestinationURI">Contains the message destination URI, e.g. "sip:user@host.example:5060". </param>
		/// <param name="szMessageText">Contains a text, e.g. "Hello World". </param>
		/// <param name="szSubject">Contains a subject text, e.g. "Very Important Message". </param>
		/// <returns>The function returns the call-ID for the send message transaction.</returns>
		/// <see cref="PostPagerMessage(string, string, string)"/>
		public string SendPagerMessage(string szDestinationURI, string szMessageText, string szSubject)
		{
			string szRet;
			int res = SipSdkDll.SendPagerMessage(_pInstance, szDestinationURI, szMessageText, szSubject, out szRet);
			SipSdkException.Check(res);
			return szRet;
		}

		/// <summary>
		/// Adds a call to the conference, it has to be in connected or hold state.
		/// The conferences implementation of SipSdkLibrary mixes all media sessions (audio for now)
		/// and sends it mixed to the SPEAKER. So in the conference you can hear everybody.
		/// <para>The Mix class needs SSE2 support.</para>
		/// </summary>
		public void ConferenceJoin()
		{
			int res = SipSdkDll.ConferenceJoin(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Removes a call from the conference, it has to be connected
		/// The conferences implementation of SipSdkLibrary mixes all media sessions (audio for now)
		/// and sends it mixed to the SPEAKER. So in the conference you can hear everybody.
		/// Remove all media sessions from the conference.
		/// This stops the playback of mixed media.
		/// </summary>
		/// <returns></returns>
		public void ConferenceRemove()
		{
			int res = SipSdkDll.ConferenceRemove(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Enables all audio codecs
		/// </summary>
		/// <returns></returns>
		/// <seealso cref="SelectVoiceCodec(int)"/>
		public void SelectAllVoiceCodecs()
		{
			int res = SipSdkDll.SelectAllVoiceCodecs(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Enables an audio codec
		/// </summary>
		/// <param name="nCodecNo">Which codec to enable</param>
		/// <see cref="SelectAllVoiceCodecs()"/>
		public void SelectVoiceCodec(int nCodecNo)
		{
			int res = SipSdkDll.SelectVoiceCodec(_pInstance, nCodecNo);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Disables all audio codecs
		/// </summary>
		/// <returns></returns>
		/// <seealso cref="DeselectVoiceCodec(int)"/>
		public void DeselectAllVoiceCodecs()
		{
			int res = SipSdkDll.DeselectAllVoiceCodecs(_pInstance);
			SipSdkException.Check(res);
		}
	
		/// <summary>
		/// Disables an audio codec
		/// </summary>
		/// <param name="nCodecNo">Which codec to disable</param>
		/// <see cref="DeselectAllVoiceCodecs()"/>
		public void DeselectVoiceCodec(int nCodecNo)
		{
			int res = SipSdkDll.DeselectVoiceCodec(_pInstance, nCodecNo);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Gets the name of an audio codec
		/// </summary>
		/// <param name="nCodecNo">For which codec to get the name. Use VoiceCodecCount to get a valid number for codec.</param>
		/// <returns>The requestes codec's name</returns>
		public string GetVoiceCodecName(int nCodecNo)
		{
			string sRet;
			int res = SipSdkDll.GetVoiceCodecName(_pInstance, nCodecNo, out sRet);
			SipSdkException.Check(res);
			return sRet;
		}

		/// <summary>
		/// Changes the preference for a codec to override the defaults. Use GetVoiceCodecName to
		/// get a list of available codes and numbers.
		/// <para>See www.faqs.org/rfcs/rfc3264.html for a description.</para>
		/// </summary>
		/// <param name="nOldIndex">The index of the codec to change preference for.</param>
		/// <param name="nNewIndex">The new index for the selected codec.</param>
		/// <returns></returns>
		public void SetAudioCodecIndex(int nOldIndex, int nNewIndex)
		{
			int res = SipSdkDll.SetAudioCodecIndex(_pInstance, nOldIndex, nNewIndex);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Stores the system configuration to a file
		/// </summary>
		/// <param name="szFilePath">The configuration file to write all settings to.</param>
		/// <returns></returns>
		/// <seealso cref="LoadConfiguration"/>
		public void StoreConfiguration(string szFilePath)
		{
			int res = SipSdkDll.StoreConfiguration(_pInstance, szFilePath);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Loads the system configuration from a file and sets the settings in the DLL accordingly.
		/// </summary>
		/// <param name="szFilePath">The configuration file to read the system settings from. Must be a file created by
		/// calling StoreConfiguration before.</param>
		/// <returns></returns>
		/// <seealso cref="StoreConfiguration(string)"/>
		public void LoadConfiguration(string szFilePath)
		{
			int res = SipSdkDll.LoadConfiguration(_pInstance, szFilePath);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Creates a new SIP account configuration for the SIP account with the given username
		/// </summary>
		/// <returns></returns>
		public void AddSipAccount()
		{
			int res = SipSdkDll.AddSipAccount(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Removes the SIP account with the current username. 
		/// When changing the Username use Unregister before and register afterwards
		/// because this function deleted the current SIP account and doesn't inform the provider
		/// about the deletion. Sh this is the place whwre you handle all password lists etc.
		/// </summary>
		/// <returns></returns>
		public void RemoveSipAccount()
		{
			int res = SipSdkDll.RemoveSipAccount(_pInstance);
			SipSdkException.Check(res);
		}

		/// <summary>
		/// Gets the index of the given SIP account based on the local URI
		/// </summary>
		/// <param name="szLocalURI">The local URI to get the index of</param>
		/// <returns>The index of the SIP account desired</returns>
		public int GetSipAccountIndex(string szLocalURI)
		{
			// -1 goes in by ref and comes back unchanged whenever the DLL reports success without
			// writing an index.
			int nRet = -1;
			int res = SipSdkDll.GetSipAccountIndex(_pInstance, szLocalURI, ref nRet);
			SipSdkException.Check(res);
			return nRet;
		}

		/// <summary>
		/// Get the call state for the given phone line
		/// </summary>
		/// <param name="nLine">The line to get the call state for</param>
		/// <returns>The call state for the requested line.</returns>
		public SipSdkDll.ECallState GetCallState(int nLine)
		{
			// SIPSDK_CallState_Free goes in by ref and is what the caller gets if the DLL leaves
			// the value untouched.
			SipSdkDll.ECallState nRet = SipSdkDll.ECallState.SIPSDK_CallState_Free;
			int res = SipSdkDll.GetCallState(_pInstance, nLine, ref nRet);
			SipSdkException.Check(res);
			return nRet;
		}

		/// <summary>
		/// Get the remote URI for a specific line
		/// </summary>
		/// <param name="nLine">The line to get the URI for</param>
		/// <returns>A string containing the remote URI for this line.</returns>
		public string GetRemoteURI(int nLine)
		{
			string szRet;
			int res = SipSdkDll.GetRemoteURI(_pInstance, nLine, out szRet);
			SipSdkException.Check(res);
			return szRet;
		}

		/// <summary>
		/// Get the SIP response code for a specific line.
		/// </summary>
		/// <param name="nLine">The line to get the SIP response code for</param>
		/// <returns>The SIP response code.</returns>
		public int GetLineResponseCode(int nLine)
		{
			// 0 goes in by ref and is returned unchanged if the DLL does not write a response
			// code.
			int nRet = 0;
			int res = SipSdkDll.GetLineResponseCode(_pInstance, nLine, ref nRet);
			SipSdkException.Check(res);
			return nRet;
		}

		/// <summary>
		/// Get the SIP response text for a specific line.
		/// </summary>
		/// <param name="nLine">The line to get the SIP response text for</param>
		/// <returns>The SIP response text.</returns>
		public string GetLineResponseText(int nLine)
		{
			string szRet;
			int res = SipSdkDll.GetLineResponseText(_pInstance, nLine, out szRet);
			SipSdkException.Check(res);
			return szRet;
		}

		/// <summary>
		/// Get the negogiated codec for the given line.
		/// </summary>
		/// <param name="nLine">Line to get information for</param>
		/// <returns>The name of the audio codec for the line. Check a list of codecs returned by GetVoiceCodecName()</returns>
		public string GetNegotiatedCodecName(int nLine)
		{
			string sRet;
			int res = SipSdkDll.GetNegotiatedCodecName(_pInstance, nLine, out sRet);
			SipSdkException.Check(res);
			return sRet;
		}

		/// <summary>
		/// Get the negogiated RTP payload type for the given line.
		/// </summary>
		/// <param name="nLine">Line to get information for</param>
		/// <returns>The RTP payload type for the codec used on the line.</returns>
		public int GetNegotiatedPayloadType(int nLine)
		{
			int nRet = 0;
			int res = SipSdkDll.GetNegotiatedPayloadType(_pInstance, nLine, ref nRet);
			SipSdkException.Check(res);
			return nRet;
		}
		#endregion

		#region Properties
		/// <summary>
		/// Get the last error that occured, as a string containing the description
		/// </summary>
		public string LastError
		{
			get
			{
				string szRet;
				// The result code of GetLastError is discarded, so reading this property never
				// goes through the check used by the other members.
				SipSdkDll.GetLastError(_pInstance, out szRet);
                return szRet;
			}
		}

		/// <summary>
		/// Use this function to check if the wav file selected for playing is still playing.
		/// <seealso cref="StartPlaying"/>
		/// <seealso cref="StopPlaying"/>
		/// </summary>
		public bool IsPlaying
		{
			get
			{
				// false goes in by ref, so false is returned if the DLL does not write the flag.
				bool bRet = false;
				int res = SipSdkDll.IsPlaying(_pInstance, ref bRet);
				SipSdkException.Check(res);
				return bRet;
			}
		}

		/// <summary>
		/// Use this function to change the current phone line. There's no validation for the
		/// line number given, if it's bigger then the maximum number of lines, the functions
		/// will create this line.
		/// Read MaxPhoneLines for the maximum number of lines possible.
		/// </summary>
		public int PhoneLine
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetPhoneLine(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				// The value goes to the DLL unchecked; any range rule is the DLL's.
				int res = SipSdkDll.SetPhoneLine(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Returns the current number of sip accounts.
		/// </summary>
		public int SipAccountCount
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetSipAccountCount(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
		}

		/// <summary>
		/// Sets the active SIP account to the given zero based index.
		/// </summary>
		public int ActiveSipAccount
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetActiveSipAccount(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				int res = SipSdkDll.SetActiveSipAccount(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Returns the current number of lines.
		/// </summary>
		public int MaxPhoneLines
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetMaxPhoneLines(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				// The value goes to the DLL unchecked; how it relates to existing lines is decided
				// there.
				int res = SipSdkDll.SetMaxPhoneLines(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Use this function to change the current registration expiration status.
		/// </summary>
		public int RegisterExpiration
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetRegisterExpiration(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				int res = SipSdkDll.SetRegisterExpiration(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Get the active UDP port for the SIP stack. Use before calling Initialize()
		/// </summary>
		public int UDPPort
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetUDPPort(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				int res = SipSdkDll.SetUDPPort(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Get the active TCP port for the SIP stack. Use before calling Initialize()
		/// </summary>
		public int TCPPort
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetTCPPort(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				int res = SipSdkDll.SetTCPPort(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Get the forward URI that is used to forward an incoming call. use only for experts
		/// </summary>
		public string ForwardURI
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetForwardURI(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetForwardURI(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Returns the NAT Keep Alive timer.
		/// </summary>
		public int NATKeepAlive
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetNATKeepAlive(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				int res = SipSdkDll.SetNATKeepAlive(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Get the RTP port-range (max. 1000 ports) starting with that
		/// number to use. The default is RTP_PORTRANGE_START_LOCAL (=30000).
		/// <para>The RTP port is used for all incoming and outgoing RTP sessions
		/// and allocates one new port for each session.</para>
		/// </summary>
		public int RtpPortStart
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetRtpPortStart(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				int res = SipSdkDll.SetRtpPortStart(_pInstance, value);
				SipSdkException.Check(res);
			}
		
		}

		/// <summary>
		/// Returns the number of available output devices.
		/// </summary>
		public int OutDevNum
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetOutDevNum(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
		}

		/// <summary>
		/// Returns the number of available input devices.
		/// </summary>
		public int InDevNum
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetInDevNum(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
		}

		/// <summary>
		/// If Do not distrub is enabled no call will be accepted --> means declined by the DLL.
		/// </summary>
		public bool DndEnabled
		{
			get
			{
				bool bRet = false;
				int res = SipSdkDll.GetDndEnabled(_pInstance, ref bRet);
				SipSdkException.Check(res);
				return bRet;
			}
			set
			{
				int res = SipSdkDll.SetDndEnabled(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets the name of the output (speaker) audio device currently used.
		/// It contains ann empty string If the current choosen output device doesn't exist.
		/// </summary>
		public string OutputDeviceName
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetOutputDeviceName(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetOutputDeviceName(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets the name of the input (speaker/recording) audio device currently used.
		/// It contains an empty string stgring If the current choosen input device doesn't exist.
		/// </summary>
		public string InputDeviceName
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetInputDeviceName(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetInputDeviceName(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Returns a bool value representing the result of IsUsable property.
		/// </summary>
		/// <param name="dllWrapper">A SipSdkDllWrapper class instance to check for Usabilty as a SIP stack</param>
		/// <returns></returns>
		public static bool IsUsable(SipSdkDllWrapper dllWrapper)
		{
			// A null wrapper gives false without any call into the DLL.
			bool bResult = false;
			if (dllWrapper != null)
			{
				// IsInitialized queries the DLL on every read; nothing is cached in the wrapper.
				bResult = dllWrapper.IsInitialized;
			}
			return bResult;
		}

		/// <summary>
		/// Returns the SIP stack initialized state.
		/// </summary>
		public bool IsInitialized
		{
			get
			{
				bool bRet = false;
				int res = SipSdkDll.IsInitialized(_pInstance, ref bRet);
				SipSdkException.Check(res);
				return bRet;
			}
		}

		/// <summary>
		/// Use this function to change that the ringtone file defined should be played on incoming call or not. 
		/// </summary>
		public bool PlayRingtone
		{
			get
			{
				bool bRet = false;
				int res = SipSdkDll.GetPlayRingtone(_pInstance, ref bRet);
				SipSdkException.Check(res);
				return bRet;
			}
			set
			{
				int res = SipSdkDll.SetPlayRingtone(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets the AGC value for the microphone.
		/// </summary>
		public bool AGC
		{
			get
			{
				bool bRet = false;
				int res = SipSdkDll.GetAGC(_pInstance, ref bRet);
				SipSdkException.Check(res);
				return bRet;
			}
			set
			{
				int res = SipSdkDll.SetAGC(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets/sets the AEC value for the microphone.
		/// </summary>
		public bool AEC
		{
			get
			{
				bool bRet = false;
				int res = SipSdkDll.GetAEC(_pInstance, ref bRet);
				SipSdkException.Check(res);
				return bRet;
			}
			set
			{
				int res = SipSdkDll.SetAEC(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets/sets the noisereduction state for the microphone.
		/// </summary>
		public bool NoiseReduction
		{
			get
			{
				bool bRet = false;
				int res = SipSdkDll.GetNoiseReduction(_pInstance, ref bRet);
				SipSdkException.Check(res);
				return bRet;
			}
			set
			{
				int res = SipSdkDll.SetNoiseReduction(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets/sets the echo tail (the time used to hold old samples in the echo cancellation buffer), in milliseconds.
		/// </summary>
		public int EchoTail
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetEchoTail(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				int res = SipSdkDll.SetEchoTail(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Returns the speaker volume in the range 0..100.
		/// </summary>
		public int SpeakerVolume
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetSpeakerVolume(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				int res = SipSdkDll.SetSpeakerVolume(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Returns the microphone volume.
		/// </summary>
		public int MicrophoneVolume
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetMicrophoneVolume(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
			set
			{
				int res = SipSdkDll.SetMicrophoneVolume(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Returns the speaker energy in the range 0..100.
		/// </summary>
		public double SpeakerEnergy
		{
			get
			{
				double dRet = 0.0;
				int res = SipSdkDll.GetSpeakerEnergy(_pInstance, ref dRet);
				SipSdkException.Check(res);
				return dRet;
			}
		}

		/// <summary>
		/// Returns the microhone energy in the range 0..100.
		/// </summary>
		public double MicrophoneEnergy
		{
			get
			{
				double dRet = 0.0;
				int res = SipSdkDll.GetMicrophoneEnergy(_pInstance, ref dRet);
				SipSdkException.Check(res);
				return dRet;
			}
		}

		/// <summary>
		/// Returns the number of audio codecs supported.
		/// </summary>
		public int VoiceCodecCount
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetVoiceCodecCount(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
		}

		/// <summary>
		/// Mutes the output audio device, the SPEAKER.
		/// </summary>
		public bool SpeakerMuted
		{
			get
			{
				bool bRet = false;
				int res = SipSdkDll.GetSpeakerMuted(_pInstance, ref bRet);
				SipSdkException.Check(res);
				return bRet;
			}
			set
			{
				int res = SipSdkDll.SetSpeakerMuted(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Mutes the output audio device, the microphone.
		/// </summary>
		public bool MicrophoneMuted
		{
			get
			{
				bool bRet = false;
				int res = SipSdkDll.GetMicrophoneMuted(_pInstance, ref bRet);
				SipSdkException.Check(res);
				return bRet;
			}
			set
			{
				int res = SipSdkDll.SetMicrophoneMuted(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Get the SIP response code for the last registration.
		/// </summary>
		public int RegistrationResponseCode
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetRegistrationResponseCode(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
		}

		/// <summary>
		/// Get the SIP response text for the last registration.
		/// </summary>
		public string RegistrationResponseText
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetRegistrationResponseText(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
		}

		/// <summary>
		/// Get if logging is enabled or not
		/// </summary>
		public bool LogEnabled
		{
			get
			{
				bool bRet = false;
				int res = SipSdkDll.GetLogEnabled(_pInstance, ref bRet);
				SipSdkException.Check(res);
				return bRet;
			}
			set
			{
				int res = SipSdkDll.SetLogEnabled(_pInstance, value);
				SipSdkException.Check(res);
			}
		}
		/// <summary>
		/// Gets the SIP Account's DisplayName via a sub-function of GetUserInfo.
		/// </summary>
		public string DisplayName
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetDisplayName(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetDisplayName(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets the SIP Account's UserName via a sub-function of GetUserInfo.
		/// </summary>
		public string UserID
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetUserID(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetUserID(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets the SIP Account's LoginID via a sub-function of GetUserInfo.
		/// </summary>
		public string LoginID
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetLoginID(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetLoginID(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets the SIP Account's Password.
		/// </summary>
		public string Password
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetPassword(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetPassword(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets the SIP Account's Realm.
		/// </summary>
		public string Realm
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetRealm(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetRealm(_pInstance, value);
				SipSdkException.Check(res);
			}

		}

		/// <summary>
		/// Gets the SIP Account's registration proxy via a sub-function of GetUserInfo.
		/// </summary>
		public string RegistrationProxy
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetRegistrationProxy(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetRegistrationProxy(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets the SIP Account's OutboundProxy via a sub-function of GetUserInfo.
		/// </summary>
		public string OutboundProxy
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetOutboundProxy(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetOutboundProxy(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets the SIP Account's AcceptLanguage via a sub-function of GetUserInfo.
		/// </summary>
		public string AcceptLanguage
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetAcceptLanguage(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetAcceptLanguage(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Returns the number of local IP addresses
		/// </summary>
		public int LocalIPsCount
		{
			get
			{
				int nRet = 0;
				int res = SipSdkDll.GetLocalIPsCount(_pInstance, ref nRet);
				SipSdkException.Check(res);
				return nRet;
			}
		}

		/// <summary>
		/// Gets the local IP address at the given index, please call GetLocalIPsCount previously to get the range.
		/// Should be the same for each session, as it's the interface's IP address.
		/// </summary>
		/// <param name="nIndex">The index of the IP address to get. The number must be between 0 and GetLocalIPsCount - 1</param>
		/// <returns>The IP address</returns>
		public string GetLocalIP(int nIndex)
		{
			string sRet;
			int res = SipSdkDll.GetLocalIP(_pInstance, nIndex, out sRet);
			SipSdkException.Check(res);
			return sRet;
		}

		/// <summary>
		/// Gets the name of the network adapter at the given index.
		/// </summary>
		/// <param name="nIndex">The index of the network adapter to get. The number must be between 0 and GetLocalIPsCount - 1,
		/// they are the same.</param>
		/// <returns>The name of the network adapter.</returns>
		public string GetNetworkAdapter(int nIndex)
		{
			string sRet;
			int res = SipSdkDll.GetNetworkAdapter(_pInstance, nIndex, out sRet);
			SipSdkException.Check(res);
			return sRet;
		}

		/// <summary>
		/// Sets the SIP Account's P=Asserted-Identitiy using the LocalIP
		/// </summary>
		public string Identity
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetIdentity(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetIdentity(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Gets/sets the PC wav sound file that should be played on incoming call. Use PlayRingtone to disable playing it.
		/// Example: @"c:/Windows/Media/Ringin.wav".
		/// </summary>
		public string RingtoneFile
		{
			get
			{
				string szRet;
				int res = SipSdkDll.GetRingtoneFile(_pInstance, out szRet);
				SipSdkException.Check(res);
				return szRet;
			}
			set
			{
				int res = SipSdkDll.SetRingtoneFile(_pInstance, value);
				SipSdkException.Check(res);
			}
		}

		/// <summary>
		/// Get the display name surrounded by the URL
		/// E.g. "&lt;sip:username@host:port&gt;;tag=#132232#" results in "" 
		/// E.g. "username &lt;sip:username@host:port&gt;;tag=#1232823#" results in "username"
		/// </summary>
		/// <param name="szURL">The URL to analyse.</param>
		/// <returns>The part of the URL the User name.</returns>
		public string URLGetDisplayName(string szURL)
		{
			string szRet;
			int res = SipSdkDll.URLGetDisplayName(_pInstance, szURL, out szRet);
			SipSdkException.Check(res);
			return szRet;
		}

		/// <summary>
		///  Get the user name in the display surrounded by the URL
		/// E.g. "&lt;sip:username@host:port&gt;;tag=#1232823#" results in "username" 
		/// E.g. "username &lt;sip:username@host:port&gt;;tag=#1232823#" results in "username"
		/// </summary>
		/// <param name="szURL">The URL to analyse.</param>
		/// <returns>The part of the URL the User name.</returns>
		public string URLGetUserName(string szURL)
		{
			string szRet;
			int res = SipSdkDll.URLGetUserName(_pInstance, szURL, out szRet);
			SipSdkException.Check(res);
			return szRet;
		}
	
		/// <summary>
		/// Get the host part in the URL (sip:sipuser@sip.provider.example:5060)
		/// E.g. "&lt;sip:username@host:port&gt;;tag=#1232823#" results in "host" 
		/// E.g. "username &lt;sip:username@host:port&gt;;tag=#1232823#" results in "host"
		/// </summary>
		/// <param name="szURL">The URL to analyse.</param>
		/// <returns>The part of the URL the host part.</returns>
		/// <seealso cref="URLGetAOR(string)"/>
		/// <seealso cref="URLGetUserName(string)"/>
		public string URLGetHost(string szURL)
		{
			string szRet;
			int res = SipSdkDll.URLGetHost(_pInstance, szURL, out szRet);
			SipSdkException.Check(res);
			return szRet;
		}

		/// <summary>
		/// Get the host part in the URL (sip:sipuser@sip.provider.example:5060). Used to access the
		/// Address Of Record (AoR) after validation.
		/// E.g. "&lt;sip:username@host:port&gt;;tag=#1232823#" results in "username@host" 
		/// E.g. "username &lt;sip:username@host:port&gt;;tag=#1232823#" results in "username@host"
		/// </summary>
		/// <param name="szURL">The URL to analyse.</param>
		/// <returns>The part of the URL the host and username part.</returns>
		/// <seealso cref="URLGetHost(string)"/>
		/// <seealso cref="URLGetUserName(string)"/>
		public string URLGetAOR(string szURL)
		{
			string szRet;
			int res = SipSdkDll.URLGetAOR(_pInstance, szURL, out szRet);
			SipSdkException.Check(res);
			return szRet;
		}

		/// <summary>
		/// Get the port part in the URL (sip:sipuser@sip.provider.example:5060)
		/// E.g. "&lt;sip:username@host:port&gt;;tag=#1232823#" results in "port" 
		/// E.g. "username &lt;sip:username@host:port&gt;;tag=#1232823#" results in "port"
		/// </summary>
		/// <param name="szURL">The URL to analyse.</param>
		/// <returns>The part of the URL containing the port. If no port is specified 5060 is returned.</returns>
		public int URLGetPort(string szURL)
		{
			int nRet = 0;
			int res = SipSdkDll.URLGetPort(_pInstance, szURL, ref nRet);
			SipSdkException.Check(res);
			return nRet;
		}
		#endregion

		#region Events Hookup
		// Roots a delegate handed to the DLL in _dllHandlers; see there.
		private T Keep<T>(T handler) where T : Delegate
		{
			_dllHandlers.Add(handler);
			return handler;
		}

		// See this function for all events availabe!
		private void SetupEventHandlers()
		{
			// Every DLL event is routed here, once, to a private dispatcher, whether or not anyone
			// has subscribed yet. Each dispatcher reads its subscriber field at the moment the
			// event fires, so the public events can be subscribed and unsubscribed at any time
			// after construction without another call into the DLL.
			SipSdkDll.SetOnStunSuccessHandler(_pInstance, Keep(new SipSdkDll.OnStunSuccess(OnStunSuccess)));
			SipSdkDll.SetOnStunFailureHandler(_pInstance, Keep(new SipSdkDll.OnStunFailure(OnStunFailure)));

			SipSdkDll.SetOnRegisteredHandler(_pInstance, Keep(new SipSdkDll.OnRegistered(OnRegistered)));
			SipSdkDll.SetOnUnregisteredHandler(_pInstance, Keep(new SipSdkDll.OnUnregistered(OnUnregistered)));
			SipSdkDll.SetOnRegisterFailedHandler(_pInstance, Keep(new SipSdkDll.OnRegisterFailed(OnRegisterFailed)));

			SipSdkDll.SetOnAlertingHandler(_pInstance, Keep(new SipSdkDll.OnAlerting(OnAlerting)));
			SipSdkDll.SetOnConnectingLineHandler(_pInstance, Keep(new SipSdkDll.OnConnectingLine(OnConnectingLine)));
			SipSdkDll.SetOnTerminatedLineHandler(_pInstance, Keep(new SipSdkDll.OnTerminatedLine(OnTerminatedLine)));
			SipSdkDll.SetOnConnectedLineHandler(_pInstance, Keep(new SipSdkDll.OnConnectedLine(OnConnectedLine)));
			SipSdkDll.SetOnHoldLineHandler(_pInstance, Keep(new SipSdkDll.OnHoldLine(OnHoldLine)));
			SipSdkDll.SetOnRemoteHoldLineHandler(_pInstance, Keep(new SipSdkDll.OnRemoteHoldLine(OnRemoteHoldLine)));
			SipSdkDll.SetOnRedirectSuccessHandler(_pInstance, Keep(new SipSdkDll.OnRedirectSuccess(OnRedirectSuccess)));
			SipSdkDll.SetOnRedirectFailureHandler(_pInstance, Keep(new SipSdkDll.OnRedirectFailure(OnRedirectFailure)));

			SipSdkDll.SetOnDtmfDetectedHandler(_pInstance, Keep(new SipSdkDll.OnDtmfDetected(OnDtmfDetected)));
			SipSdkDll.SetOnPlayfileStopHandler(_pInstance, Keep(new SipSdkDll.OnPlayfileStop(OnPlayfileStop)));

			SipSdkDll.SetOnPIMIncomingMessageHandler(_pInstance, Keep(new SipSdkDll.OnPIMIncomingMessage(OnPIMIncomingMessage)));

			SipSdkDll.SetOnLocalMediaStartedHandler(_pInstance, Keep(new SipSdkDll.OnLocalMediaStarted(OnLocalMediaStarted)));
			SipSdkDll.SetOnLocalMediaStopedHandler(_pInstance, Keep(new SipSdkDll.OnLocalMediaStoped(OnLocalMediaStoped)));
			SipSdkDll.SetOnRemoteMediaStartedHandler(_pInstance, Keep(new SipSdkDll.OnRemoteMediaStarted(OnRemoteMediaStarted)));
			SipSdkDll.SetOnRemoteMediaStopedHandler(_pInstance, Keep(new SipSdkDll.OnRemoteMediaStoped(OnRemoteMediaStoped)));

			SipSdkDll.SetOnPostPagerMessageResultHandler(_pInstance, Keep(new SipSdkDll.OnPostPagerMessageResult(OnPostPagerMessageResult)));

			SipSdkDll.SetOnOutgoingSipRequestHandler(_pInstance, Keep(new SipSdkDll.OnOutgoingSipRequest(OnOutgoingSipRequest)));
			SipSdkDll.SetOnOutgoingSipResponseHandler(_pInstance, Keep(new SipSdkDll.OnOutgoingSipResponse(OnOutgoingSipResponse)));
			SipSdkDll.SetOnIncomingSipRequestHandler(_pInstance, Keep(new SipSdkDll.OnIncomingSipRequest(OnIncomingSipRequest)));
			SipSdkDll.SetOnIncomingSipResponseHandler(_pInstance, Keep(new SipSdkDll.OnIncomingSipResponse(OnIncomingSipResponse)));
        }
		#endregion

		#region Internal event dispatchers
		private void OnRegistered(string localURI)
		{
			// Null means no subscriber. The event is then dropped, not kept for handlers added
			// later.
			// Read once, so that a handler removed on another thread after the test cannot turn
			// the call below into a null reference.
			SipSdkDll.OnRegistered handler = this.onRegisteredDelegate;
			if (handler != null)
			{
				// InvokeRequired is true when the DLL raises the event on a thread other than the
				// one that owns the control's handle. The call is then queued to that thread with
				// BeginInvoke, which returns at once. The DLL thread never waits for the user
				// interface, and an exception thrown by a handler surfaces on the UI thread, not
				// here.
				if (_control.InvokeRequired)
				{
					// BeginInvoke matches the argument array to the delegate's parameters by
					// position and count. A mismatch is not caught here; it only shows when the UI
					// thread runs the queued call. Queued calls run in the order the DLL raised
					// them, after this dispatcher has already returned.
					_control.BeginInvoke(handler, new object[] {localURI});
				}
				else
				{
					// This branch is taken when the event arrives on the control's own thread. It
					// is also taken when neither the control nor a parent has a handle, because
					// InvokeRequired is then false. Handlers run synchronously before this
					// dispatcher returns, and an exception from a handler propagates out of it
					// toward the DLL.
					handler(localURI);
				}
			}
		}

		private void OnUnregistered(string localURI)
		{
			SipSdkDll.OnUnregistered handler = this.onUnregisteredDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {localURI});
				}
				else
				{
					handler(localURI);
				}
			}
		}
		
		private void OnStunSuccess()
		{
			SipSdkDll.OnStunSuccess handler = this.onStunSuccessDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					// The delegate takes no arguments, so it is queued without an argument array.
					_control.BeginInvoke(handler);
				}
				else
				{
					handler();
				}
			}
		}

		private void OnStunFailure()
		{
			SipSdkDll.OnStunFailure handler = this.onStunFailureDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler);
				}
				else
				{
					handler();
				}
			}
		}

		private void OnRegisterFailed(string localURI, SipSdkDll.EStateCause cause)
		{
			SipSdkDll.OnRegisterFailed handler = this.onRegisterFailedDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					// cause is boxed into the array and passed through unchanged; its values are
					// those of SipSdkDll.EStateCause.
					_control.BeginInvoke(handler, new object[] {localURI, cause});
				}
				else
				{
					handler(localURI, cause);
				}
			}
		}

		private void OnAlerting(string from, string localURI, int line)
		{
			SipSdkDll.OnAlerting handler = this.onAlertingDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					// When the event came from another thread, the handler runs after this
					// dispatcher has already returned to the DLL. Nothing the handler does can
					// shape how the DLL continues from this callback. The line argument identifies
					// the call, while the call methods of this class act on the current PhoneLine.
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}

		private void OnConnectingLine(string from, string localURI, int line)
		{
			SipSdkDll.OnConnectingLine handler = this.onConnectingLineDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}

		private void OnTerminatedLine(string from, string localURI, int line)
		{
			SipSdkDll.OnTerminatedLine handler = this.onTerminatedLineDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}

		private void OnConnectedLine(string from, string localURI, int line)
		{
			SipSdkDll.OnConnectedLine handler = this.onConnectedLineDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}

		private void OnHoldLine(string from, string localURI, int line)
		{
			SipSdkDll.OnHoldLine handler = this.onHoldLineDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}

		private void OnRemoteHoldLine(string from, string localURI, int line)
		{
			SipSdkDll.OnRemoteHoldLine handler = this.onRemoteHoldLineDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}

		private void OnRedirectSuccess(string localURI, int line)
		{
			SipSdkDll.OnRedirectSuccess handler = this.onRedirectSuccessDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					// The redirect events carry only localURI and the line, with no remote party.
					_control.BeginInvoke(handler, new object[] {localURI, line});
				}
				else
				{
					handler(localURI, line);
				}
			}
		}

		private void OnRedirectFailure(string localURI, int line)
		{
			SipSdkDll.OnRedirectFailure handler = this.onRedirectFailureDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {localURI, line});
				}
				else
				{
					handler(localURI, line);
				}
			}
		}

		private void OnDtmfDetected(string from, string localURI, int line, int signal)
		{
			SipSdkDll.OnDtmfDetected handler = this.onDtmfDetectedDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					// signal is passed on as the raw int received from the DLL; no conversion to a
					// digit character happens here.
					_control.BeginInvoke(handler, new object[] {from, localURI, line, signal});
				}
				else
				{
					handler(from, localURI, line, signal);
				}
			}
		}

		private void OnPlayfileStop(string from, string localURI, int line)
		{
			SipSdkDll.OnPlayfileStop handler = this.onPlayfileStopDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}

		private void OnPIMIncomingMessage(string from, string subject, string message)
		{
			SipSdkDll.OnPIMIncomingMessage handler = this.onPIMIncomingMessageDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					// This event carries no line number, and the array order is from, subject,
					// message, matching the delegate.
					_control.BeginInvoke(handler, new object[] {from, subject, message});
				}
				else
				{
					handler(from, subject, message);
				}
			}
		}

		private void OnLocalMediaStarted(string from, string localURI, int line)
		{
			SipSdkDll.OnLocalMediaStarted handler = this.onLocalMediaStartedDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}

		private void OnLocalMediaStoped(string from, string localURI, int line)
		{
			SipSdkDll.OnLocalMediaStoped handler = this.onLocalMediaStopedDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}
		private void OnRemoteMediaStarted(string from, string localURI, int line)
		{
			SipSdkDll.OnRemoteMediaStarted handler = this.onRemoteMediaStartedDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}

		private void OnRemoteMediaStoped(string from, string localURI, int line)
		{
			SipSdkDll.OnRemoteMediaStoped handler = this.onRemoteMediaStopedDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {from, localURI, line});
				}
				else
				{
					handler(from, localURI, line);
				}
			}
		}

		private void OnPostPagerMessageResult(string remoteURI, string messageText, int statusCode, string statusText)
		{
			SipSdkDll.OnPostPagerMessageResult handler = this.onPostPagerMessageResultDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					// The status code and text are passed on unchanged. The array must keep the
					// order remoteURI, messageText, statusCode, statusText.
					_control.BeginInvoke(handler, new object[] {remoteURI, messageText, statusCode, statusText});
				}
				else
				{
					handler(remoteURI, messageText, statusCode, statusText);
				}
			}
		}
		/// <summary>
		/// The four SIP trace events can fire for every message sent or received. While one has a
		/// subscriber, each message posts a separate call to the UI thread. With no subscriber,
		/// only the null check runs.
		/// </summary>
		private void OnOutgoingSipRequest(string messageText, string remoteAddress, int remotePort)
		{
			SipSdkDll.OnOutgoingSipRequest handler = this.onOutgoingSipRequestDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					// The message text is passed on as received; the array order is messageText,
					// remoteAddress, remotePort.
					_control.BeginInvoke(handler, new object[] {messageText, remoteAddress, remotePort});
				}
				else
				{
					handler(messageText, remoteAddress, remotePort);
				}
			}
		}

		private void OnOutgoingSipResponse(string messageText, string remoteAddress, int remotePort)
		{
			SipSdkDll.OnOutgoingSipResponse handler = this.onOutgoingSipResponseDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {messageText, remoteAddress, remotePort});
				}
				else
				{
					handler(messageText, remoteAddress, remotePort);
				}
			}
		}

		private void OnIncomingSipRequest(string messageText, string remoteAddress, int remotePort)
		{
			SipSdkDll.OnIncomingSipRequest handler = this.onIncomingSipRequestDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {messageText, remoteAddress, remotePort});
				}
				else
				{
					handler(messageText, remoteAddress, remotePort);
				}
			}
		}

		private void OnIncomingSipResponse(string messageText, string remoteAddress, int remotePort)
		{
			SipSdkDll.OnIncomingSipResponse handler = this.onIncomingSipResponseDelegate;
			if (handler != null)
			{
				if (_control.InvokeRequired)
				{
					_control.BeginInvoke(handler, new object[] {messageText, remoteAddress, remotePort});
				}
				else
				{
					handler(messageText, remoteAddress, remotePort);
				}
			}
		}
		#endregion

		#region Event handler delegate list
		/// <summary>
		/// Explicit accessors keep the subscribers in a private field, so the dispatchers can test
		/// and invoke that field directly.
		/// </summary>
		public event SipSdkDll.OnStunSuccess OnStunSuccessEvent
		{
			// Synchronized locks the wrapper instance for the duration of the accessor. Concurrent
			// add and remove calls on any of these events are serialized, and none loses another's
			// change. Combining delegates builds a new delegate object, so a dispatcher already
			// invoking the old one is not affected.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onStunSuccessDelegate += value; }
			// Removing a handler that was never added leaves the field unchanged. Removing the
			// last one sets it back to null, and from then on the dispatcher drops the event.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onStunSuccessDelegate -= value; }
		}

		public event SipSdkDll.OnStunFailure OnStunFailureEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onStunFailureDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onStunFailureDelegate -= value; }
		}

		public event SipSdkDll.OnRegistered OnRegisteredEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onRegisteredDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onRegisteredDelegate -= value; }
		}

		public event SipSdkDll.OnUnregistered OnUnregisteredEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onUnregisteredDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onUnregisteredDelegate -= value; }
		}

		public event SipSdkDll.OnRegisterFailed OnRegisterFailedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onRegisterFailedDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onRegisterFailedDelegate -= value; }
		}
		public event SipSdkDll.OnAlerting OnAlertingEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onAlertingDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onAlertingDelegate -= value; }
		}

		public event SipSdkDll.OnConnectingLine OnConnectingLineEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onConnectingLineDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onConnectingLineDelegate -= value; }
		}

		public event SipSdkDll.OnTerminatedLine OnTerminatedLineEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onTerminatedLineDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onTerminatedLineDelegate -= value; }
		}

		public event SipSdkDll.OnConnectedLine OnConnectedLineEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onConnectedLineDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onConnectedLineDelegate -= value; }
		}

		public event SipSdkDll.OnHoldLine OnHoldLineEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onHoldLineDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onHoldLineDelegate -= value; }
		}

		public event SipSdkDll.OnRemoteHoldLine OnRemoteHoldLineEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onRemoteHoldLineDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onRemoteHoldLineDelegate -= value; }
		}

		public event SipSdkDll.OnRedirectSuccess OnRedirectSuccessEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onRedirectSuccessDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onRedirectSuccessDelegate -= value; }
		}

		public event SipSdkDll.OnRedirectFailure OnRedirectFailureEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onRedirectFailureDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onRedirectFailureDelegate -= value; }
		}

		public event SipSdkDll.OnDtmfDetected OnDtmfDetectedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onDtmfDetectedDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onDtmfDetectedDelegate -= value; }
		}

		public event SipSdkDll.OnPlayfileStop OnPlayfileStopEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onPlayfileStopDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onPlayfileStopDelegate -= value; }
		}

		public event SipSdkDll.OnPIMIncomingMessage OnPIMIncomingMessageEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onPIMIncomingMessageDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onPIMIncomingMessageDelegate -= value; }
		}

		public event SipSdkDll.OnLocalMediaStarted OnLocalMediaStartedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onLocalMediaStartedDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onLocalMediaStartedDelegate -= value; }
		}

		public event SipSdkDll.OnLocalMediaStoped OnLocalMediaStopedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onLocalMediaStopedDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onLocalMediaStopedDelegate -= value; }
		}
		public event SipSdkDll.OnRemoteMediaStarted OnRemoteMediaStartedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onRemoteMediaStartedDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onRemoteMediaStartedDelegate -= value; }
		}

		public event SipSdkDll.OnRemoteMediaStoped OnRemoteMediaStopedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onRemoteMediaStopedDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onRemoteMediaStopedDelegate -= value; }
		}

		public event SipSdkDll.OnPostPagerMessageResult OnPostPagerMessageResultEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onPostPagerMessageResultDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onPostPagerMessageResultDelegate -= value; }
		}

		public event SipSdkDll.OnOutgoingSipRequest OnOutgoingSipRequestEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onOutgoingSipRequestDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onOutgoingSipRequestDelegate -= value; }
		}

		public event SipSdkDll.OnOutgoingSipResponse OnOutgoingSipResponseEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onOutgoingSipResponseDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onOutgoingSipResponseDelegate -= value; }
		}

		public event SipSdkDll.OnIncomingSipRequest OnIncomingSipRequestEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onIncomingSipRequestDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onIncomingSipRequestDelegate -= value; }
		}

		public event SipSdkDll.OnIncomingSipResponse OnIncomingSipResponseEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { this.onIncomingSipResponseDelegate += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { this.onIncomingSipResponseDelegate -= value; }
		}
		#endregion

		/// <summary>
		/// Disposing of this class. Cleans up the DLL instance when the wrapper class is disposed.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			// Stops the finalizer from repeating the work after an explicit Dispose. If
			// Dispose(true) throws, this line is skipped, but the finalizer then finds the cleared
			// field.
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Dispose() method implmentation.
		/// </summary>
		~SipSdkDllWrapper()
		{
			// Runs on the finalizer thread only when Dispose was never called, or when it threw
			// before GC.SuppressFinalize. It touches only the native pointer and never _control,
			// which may already have been finalized.
			Dispose(false);
		}
		
		/// <summary>
		/// Dispose() method implmentation.
		/// </summary>
		/// <param name="disposing">True when called from Dispose(), false when called from the finalizer. In both cases the DLL instance is destroyed once, by the wrapper that created it.</param>
		protected virtual void Dispose(bool disposing)
		{
			// The pointer is copied and the field cleared before Destroy. A second Dispose, or the
			// finalizer after an explicit Dispose, then finds IntPtr.Zero and does nothing, so the
			// instance is destroyed at most once.
			IntPtr p = this._pInstance;
			if (p != IntPtr.Zero)
			{
				this._pInstance = IntPtr.Zero;
				// The field is already zero at this point, so if Destroy throws, the finalizer
				// does not attempt it again.
				if (_ownsInstance)
				{
					SipSdkDll.Destroy(p);
				}
			}
		}
	}
}
