/*
 * Exposes a native SIP telephony library to managed code as static P/Invoke declarations, all
 * bound to VoIPSIPDll.dll. Create returns an opaque instance pointer, and every other method takes
 * that pointer as its first argument, so each call reaches the same native object. Most calls
 * return an int status that equals S_OK on success, and they hand values back through ref
 * parameters. String results go through thin wrappers that give the native side a fixed-size
 * StringBuilder and return a managed string only on success. Callbacks are registered through
 * wrappers that first store the delegate in a static field, so it stays reachable while native
 * code holds its function pointer.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;


namespace selvorix.SipSdkLibrary
{
	// Represents a SIP SDK DLL.
	// The Create() method can be called to create an SDK instance.
	public class SipSdkDll
	{
		// Call states for the phone lines.
		public enum ECallState
		{
			/// <summary>
			/// GetCallState fills this enum through a ref parameter, straight from the native int,
			/// so these numbers must match the native numbering exactly. Renumbering or reordering
			/// any member would make every reported state read as a different one.
			/// </summary>
			SIPSDK_CallState_Inbound = 0,
			SIPSDK_CallState_Outbound = 1,
			SIPSDK_CallState_Connected = 2,
			SIPSDK_CallState_Conferenced = 3,
			SIPSDK_CallState_LocalHeld = 4,
			SIPSDK_CallState_RemoteHeld = 5,
			SIPSDK_CallState_Transfering = 6,
			/// <summary>
			/// Free is the highest defined value. A native value outside 0 to 7 still converts to
			/// ECallState without error, because C# enums accept undefined numbers, so a switch
			/// over the state needs a default branch.
			/// </summary>
			SIPSDK_CallState_Free = 7
		}

		// Reasons for the phone lines termination.
		public enum EStateCause
		{
			/// <summary>
			/// The native side supplies this as the cause argument of OnRegisterFailed. For the
			/// same reason as ECallState, the numbers must match the native ones.
			/// </summary>
			SIPSDK_StateCause_Unknown = 0,
			SIPSDK_StateCause_CouldNotConnect = 1,
			SIPSDK_StateCause_NotAuthorized = 2,
			SIPSDK_StateCause_Timeout = 3
		}

		// Maximal length of the string returned by SIP SDK.
		public const int SIPSDK_MAX_STRLEN = 512;

		/// <summary>
		/// Zero is the only success value compared against anywhere in this class, and each failure
		/// constant below is negative. Every wrapper treats any result other than exactly S_OK as
		/// failure.
		/// </summary>
		public const int S_OK = 0;
		/// <summary>
		/// E_POINTER, E_FAIL and E_INVALIDARG hold the standard Windows HRESULT values written as
		/// signed decimals. A hexadecimal literal above int.MaxValue would be typed uint and would
		/// need an unchecked cast to fit these int constants.
		/// </summary>
		public const int E_POINTER = -2147467261;
		public const int E_FAIL = -2147467259;
		public const int E_INVALIDARG = -2147024809;
		/// <summary>
		/// These are library-specific negative codes. Compare the returned int against them to tell
		/// these cases apart from a general E_FAIL.
		/// </summary>
		public const int E_INVALIDLICENSEKEY = -2022244350;
		public const int E_TRIALPERIODEXPIRED = -2022244347;
		/// <summary>
		/// This is a distinct code from E_FAIL. IsInitialized below lets a caller query the
		/// instance state directly instead of inferring it from this code.
		/// </summary>
		public const int E_NOTINITIALIZED = -2022244345;


		/// <summary>
		/// Returns the instance pointer that every other method takes as pInstance. The window
		/// handle is forwarded as given. Nothing in this class checks the returned pointer, so any
		/// test for IntPtr.Zero belongs to the caller.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_Create")]
		public static extern IntPtr Create(
			IntPtr window);

		/// <summary>
		/// Takes the pointer returned by Create. The static handler fields further down keep their
		/// delegates after this call, because nothing here clears them.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_Destroy")]
		public static extern int Destroy(
			IntPtr pInstance);

		/// <summary>
		/// No CharSet is set on these imports, so the listen address and every other plain string
		/// parameter in this class are marshalled as ANSI char pointers.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_Initialize")]
		public static extern int Initialize(
			IntPtr pInstance,
			string szListenIP);

		/// <summary>
		/// Like every extern here, this only forwards the pointer and returns the native status
		/// unchanged. No managed state is touched.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_Shutdown")]
		public static extern int Shutdown(
			IntPtr pInstance);

		/// <summary>
		/// The int returned is only the status of this call. The OnRegistered, OnUnregistered and
		/// OnRegisterFailed delegates and the GetRegistrationResponse accessors below are the other
		/// registration-related entry points.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_Register")]
		public static extern int Register(
			IntPtr pInstance);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_UnRegister")]
		public static extern int UnRegister(
			IntPtr pInstance);

		/// <summary>
		/// Connect returns a status only, not a call handle. Later queries and callbacks such as
		/// GetCallState, GetRemoteURI and OnConnectedLine identify calls by an int line number
		/// instead.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_Connect")]
		public static extern int Connect(
			IntPtr pInstance,
			string szRemoteURI);

		/// <summary>
		/// Disconnect, AcceptCall, Hold, Unhold and the conference calls take only the instance
		/// pointer and no line number. GetPhoneLine and SetPhoneLine are the only calls here that
		/// read or set a current line.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_Disconnect")]
		public static extern int Disconnect(
			IntPtr pInstance);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_AcceptCall")]
		public static extern int AcceptCall(
			IntPtr pInstance);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_TransferCall")]
		public static extern int TransferCall(
			IntPtr pInstance,
			string szDestinationURI);

		/// <summary>
		/// TransferCall takes a destination URI string, while this takes an int line number.
		/// OnRedirectSuccess and OnRedirectFailure pass back a line argument of the same kind.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_RedirectCall")]
		public static extern int RedirectCall(
			IntPtr pInstance,
			int nDestinationLine);
			   
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_Hold")]
		public static extern int Hold(
			IntPtr pInstance);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_Unhold")]
		public static extern int Unhold(
			IntPtr pInstance);

		/// <summary>
		/// nSeconds is forwarded unchecked. No range validation happens on the managed side, so
		/// zero or negative values reach the native library as given.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_EnableKeepAlive")]
		public static extern int EnableKeepAlive(
			IntPtr pInstance,
			int nSeconds);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_DisableKeepAlive")]
		public static extern int DisableKeepAlive(
			IntPtr pInstance);

		/// <summary>
		/// Server and port are passed as an ANSI string and an int with no managed validation. The
		/// OnStunSuccess and OnStunFailure callback types near the end share the STUN name.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_EnableSTUN")]
		public static extern int EnableSTUN(
			IntPtr pInstance,
			string szServer,
			int nPort);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_DisableSTUN")]
		public static extern int DisableSTUN(
			IntPtr pInstance);

		/// <summary>
		/// All five arguments go over in one call: three ANSI strings and an int port, plus the
		/// instance pointer. Nothing on the managed side validates them.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_EnableTURN")]
		public static extern int EnableTURN(
			IntPtr pInstance,
			string szServer,
			int nPort,
			string szUsername,
			string szPassword);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_DisableTURN")]
		public static extern int DisableTURN(
			IntPtr pInstance);

		/// <summary>
		/// The digit is a string, not a char, so it crosses the boundary as an ANSI char pointer.
		/// OnDtmfDetected reports detected tones as an int signal instead.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SendDTMF")]
		public static extern int SendDTMF(
			IntPtr pInstance,
			string szDigit);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_StartPlaying")]
		public static extern int StartPlaying(
			IntPtr pInstance,
			string szFileName);

		/// <summary>
		/// This variant and StopPlayingAtLine take an explicit line number. StartPlaying and
		/// StopPlaying take only the instance pointer.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_StartPlayingAtLine")]
		public static extern int StartPlayingAtLine(
			IntPtr pInstance,
			string szFileName,
			int nLineNo);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_StopPlaying")]
		public static extern int StopPlaying(
			IntPtr pInstance);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_StopPlayingAtLine")]
		public static extern int StopPlayingAtLine(
			IntPtr pInstance,
			int nLineNo);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_StartRecording")]
		public static extern int StartRecording(
			IntPtr pInstance,
			string szFileName);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_StopRecording")]
		public static extern int StopRecording(
			IntPtr pInstance);

		/// <summary>
		/// A public raw import that writes into a caller-supplied StringBuilder. No EntryPoint is
		/// given, so the method name itself must equal the native export, which is why these raw
		/// imports keep the SIPSDK_ prefix. A builder smaller than SIPSDK_MAX_STRLEN gives the
		/// native side less room than the wrapper below provides.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetOutDevName(
			IntPtr pInstance,
			int nIndex,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szDevName);

		/// <summary>
		/// Returns the native status and, only on S_OK, the device name. nIndex is forwarded
		/// unchanged; GetOutDevNum returns the count it pairs with. Each call allocates a fresh
		/// buffer, so enumerating three devices creates three builders of capacity 512.
		/// </summary>
		public static int GetOutDevName(
			IntPtr pInstance,
			int nIndex,
			out string szDevName)
		{
			// C# requires every out parameter to be assigned before return. Setting it first means
			// any failing status leaves the caller holding null rather than a stale value.
			szDevName = null;
			// The capacity of SIPSDK_MAX_STRLEN sets the size of the buffer the marshaller gives
			// the native function for its LPStr output.
			StringBuilder sbDevName = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetOutDevName(pInstance, nIndex, sbDevName);
			// The builder is read only on success. On any other status, for example
			// E_NOTINITIALIZED, whatever the native side left in the buffer is ignored and
			// szDevName stays null.
			if (retVal == SipSdkDll.S_OK)
			{
				szDevName = sbDevName.ToString();
			}
			// The raw status goes back unchanged, so a caller must check it before using the
			// string. A null string together with a non-S_OK code is the failure case.
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetInDevName(
			IntPtr pInstance,
            int nIndex,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szDevName);

		/// <summary>
		/// Follows the same steps as GetOutDevName and pairs with the count from GetInDevNum. Every
		/// string getter below repeats this pattern, with only the native function and its input
		/// arguments changed.
		/// </summary>
		public static int GetInDevName(
			IntPtr pInstance,
			int nIndex,
			out string szDevName)
		{
			szDevName = null;
			StringBuilder sbDevName = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetInDevName(pInstance, nIndex, sbDevName);
			if (retVal == SipSdkDll.S_OK)
			{
				szDevName = sbDevName.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// Customer ID and key both travel as ANSI strings. The result is the raw native status,
		/// with no managed checks on either value.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetLicenseKey")]
		public static extern int SetLicenseKey(
			IntPtr pInstance,
			string szCustomerID,
			string szLicenseKey);

		/// <summary>
		/// Takes three input strings plus an output buffer for the response text. SendPagerMessage
		/// below supplies that buffer at SIPSDK_MAX_STRLEN capacity.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_SendPagerMessage(
			IntPtr pInstance,
			string szDestinationURI,
			string szMessageText,
			string szSubject,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szResponseCodeText);

		/// <summary>
		/// Returns the native status and, on S_OK only, the response code text. PostPagerMessage
		/// takes the same three inputs with no output buffer, and OnPostPagerMessageResult declares
		/// statusCode and statusText parameters for a message result.
		/// </summary>
		public static int SendPagerMessage(
			IntPtr pInstance,
			string szDestinationURI,
			string szMessageText,
			string szSubject,
			out string szResponseCodeText)
		{
			szResponseCodeText = null;
			StringBuilder sbResponseCodeText = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_SendPagerMessage(pInstance, szDestinationURI, szMessageText, szSubject,
				sbResponseCodeText);
			if (retVal == SipSdkDll.S_OK)
			{
				szResponseCodeText = sbResponseCodeText.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// Returns only the int status. Unlike SendPagerMessage, it provides no buffer, so no
		/// response text comes back from this call.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_PostPagerMessage")]
		public static extern int PostPagerMessage(
			IntPtr pInstance,
			string szDestinationURI,
			string szMessageText,
			string szSubject);

		/// <summary>
		/// Conference join and remove take only the instance pointer. Any line they act on is not
		/// named in the call.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_ConferenceJoin")]
		public static extern int ConferenceJoin(
			IntPtr pInstance);
			
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_ConferenceRemove")]
		public static extern int ConferenceRemove(
			IntPtr pInstance);
			
		/// <summary>
		/// Codec selection works on int codec numbers. GetVoiceCodecCount gives how many codecs
		/// there are and GetVoiceCodecName names one by number, while this call and the three after
		/// it select or deselect all codecs or one of them.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SelectAllVoiceCodecs")]
		public static extern int SelectAllVoiceCodecs(
			IntPtr pInstance);
			
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SelectVoiceCodec")]
		public static extern int SelectVoiceCodec(
			IntPtr pInstance,
			int nCodecNo);
			
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_DeselectAllVoiceCodecs")]
		public static extern int DeselectAllVoiceCodecs(
			IntPtr pInstance);
			
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_DeselectVoiceCodec")]
		public static extern int DeselectVoiceCodec(
			IntPtr pInstance,
			int nCodecNo);
			
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetVoiceCodecName(
			IntPtr pInstance,
			int nCodecNo,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szCodecName);
			
		/// <summary>
		/// Uses the same buffer-and-status pattern as GetOutDevName, keyed by codec number. A
		/// failing status leaves szCodecName null.
		/// </summary>
		public static int GetVoiceCodecName(
			IntPtr pInstance,
			int nCodecNo,
			out string szCodecName)
		{
			szCodecName = null;
			StringBuilder sbCodecName = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetVoiceCodecName(pInstance, nCodecNo, sbCodecName);
			if (retVal == SipSdkDll.S_OK)
			{
				szCodecName = sbCodecName.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// Both indices are forwarded unchecked, so any range check against GetVoiceCodecCount
		/// happens in native code, if at all.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetAudioCodecIndex")]
		public static extern int SetAudioCodecIndex(
			IntPtr pInstance,
			int nOldIndex,
			int nNewIndex);

		/// <summary>
		/// Store and load both take a file path as an ANSI string. A path with characters outside
		/// the current ANSI code page cannot be passed through exactly.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_StoreConfiguration")]
		public static extern int StoreConfiguration(
			IntPtr pInstance,
			string szFilePath);
			
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_LoadConfiguration")]
		public static extern int LoadConfiguration(
			IntPtr pInstance,
			string szFilePath);

		/// <summary>
		/// Neither AddSipAccount nor RemoveSipAccount takes an account index. The account numbers
		/// are handled by GetSipAccountCount, GetActiveSipAccount and SetActiveSipAccount below.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_AddSipAccount")]
		public static extern int AddSipAccount(
			IntPtr pInstance);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_RemoveSipAccount")]
		public static extern int RemoveSipAccount(
			IntPtr pInstance);

		/// <summary>
		/// pnIndex is ref, not out, so C# makes the caller initialise it before the call. If the
		/// native side does not write it, for example on failure, the caller reads back its own
		/// initial value, so check the status first.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetSipAccountIndex")]
		public static extern int GetSipAccountIndex(
			IntPtr pInstance,
			string szLocalURI,
			ref int pnIndex);

		/// <summary>
		/// A raw import for the last error text. Like the other raw imports, it relies on the
		/// caller to size the builder.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetLastError(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szLastError);

		/// <summary>
		/// This method's own status decides whether szLastError is filled. If fetching the text
		/// itself fails, the string stays null even when an earlier call has failed.
		/// </summary>
		public static int GetLastError(
			IntPtr pInstance,
			out string szLastError)
		{
			szLastError = null;
			StringBuilder sbLastError = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetLastError(pInstance, sbLastError);
			if (retVal == SipSdkDll.S_OK)
			{
				szLastError = sbLastError.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// A bool without MarshalAs is marshalled as a 4-byte Win32 BOOL, so the native side writes
		/// a 32-bit value: zero becomes false and any nonzero value becomes true. The same holds
		/// for every bool and ref bool parameter below.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_IsPlaying")]
		public static extern int IsPlaying(
			IntPtr pInstance,
			ref bool pbIsPlaying);

		/// <summary>
		/// Retrieves the number of SIP accounts managed by the SDK.
		/// More accounts can be added with AddSipAccount method.
		/// </summary>
		/// <param name="pInstance">Pointer to the instance.</param>
		/// <param name="pnSipAccountCount">Reference to the int which will receive the number of accounts.</param>
		/// <returns>Returns S_OK if successful, error code otherwise.</returns>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetSipAccountCount")]
		public static extern int GetSipAccountCount(
			IntPtr pInstance,
			ref int pnSipAccountCount);

		/// <summary>
		/// Retrieves the currently active SIP account.
		/// </summary>
		/// <param name="pInstance">Pointer to the instance.</param>
		/// <param name="pnActiveSipAccount">Reference to the int which will receive the 
		/// number of the active account.</param>
		/// <returns>Returns S_OK if successful, error code otherwise.</returns>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetActiveSipAccount")]
		public static extern int GetActiveSipAccount(
			IntPtr pInstance,
			ref int pnActiveSipAccount);

		/// <summary>
		/// Specifies the active SIP account.
		/// </summary>
		/// <param name="pInstance">Pointer to the instance.</param>
		/// <param name="nActiveSipAccount">The number of the active account.</param>
		/// <returns>Returns S_OK if successful, error code otherwise.</returns>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetActiveSipAccount")]
		public static extern int SetActiveSipAccount(
			IntPtr pInstance,
			int nActiveSipAccount);

		/// <summary>
		/// Reads the current line number through a ref int, and SetPhoneLine writes it. Both use
		/// plain ints with no managed check against GetMaxPhoneLines.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetPhoneLine")]
		public static extern int GetPhoneLine(
			IntPtr pInstance,
			ref int pnPhoneLine);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetPhoneLine")]
		public static extern int SetPhoneLine(
			IntPtr pInstance,
			int nPhoneLine);

		/// <summary>
		/// Retrieves the maximal number of phone lines managed by the SDK.
		/// </summary>
		/// <param name="pInstance">Pointer to the instance.</param>
		/// <param name="pnMaxPhoneLines">Reference to the int which will receive
		/// the maximal number of the phone lines.</param>
		/// <returns>Returns S_OK if successful, error code otherwise.</returns>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetMaxPhoneLines")]
		public static extern int GetMaxPhoneLines(
			IntPtr pInstance,
			ref int pnMaxPhoneLines);

		/// <summary>
		/// Specifies the maximal number of phone lines to use.
		/// </summary>
		/// <param name="pInstance">Pointer to the instance.</param>
		/// <param name="nMaxPhoneLines">The number of the phone lines to set.</param>
		/// <returns>Returns S_OK if successful, error code otherwise.</returns>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetMaxPhoneLines")]
		public static extern int SetMaxPhoneLines(
			IntPtr pInstance,
			int nMaxPhoneLines);

		/// <summary>
		/// Expiration is read and written as a plain int with no unit or range enforced here. The
		/// value passes through unchanged in both directions.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetRegisterExpiration")]
		public static extern int GetRegisterExpiration(
			IntPtr pInstance,
			ref int pnRegisterExpiration);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetRegisterExpiration")]
		public static extern int SetRegisterExpiration(
			IntPtr pInstance,
			int nRegisterExpiration);

		/// <summary>
		/// The UDP and TCP ports are ints, so values outside 0 to 65535 are not rejected here and
		/// reach native code as given.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetUDPPort")]
		public static extern int GetUDPPort(
			IntPtr pInstance,
			ref int pnUDPPort);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetUDPPort")]
		public static extern int SetUDPPort(
			IntPtr pInstance,
			int nUDPPort);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetTCPPort")]
		public static extern int GetTCPPort(
			IntPtr pInstance,
			ref int pnTCPPort);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetTCPPort")]
		public static extern int SetTCPPort(
			IntPtr pInstance,
			int nTCPPort);

		/// <summary>
		/// A raw import for the forward URI. GetForwardURI wraps it with the usual buffer, and
		/// SetForwardURI writes the value as an ANSI string.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetForwardURI(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szForwardURI);

		public static int GetForwardURI(
			IntPtr pInstance,
			out string szForwardURI)
		{
			szForwardURI = null;
			StringBuilder sbForwardURI = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetForwardURI(pInstance, sbForwardURI);
			if (retVal == SipSdkDll.S_OK)
			{
				szForwardURI = sbForwardURI.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetForwardURI")]
		public static extern int SetForwardURI(
			IntPtr pInstance,
			string szForwardURI);

		/// <summary>
		/// This pair is separate from EnableKeepAlive and DisableKeepAlive above. It reads and
		/// writes a stored int setting, instead of taking seconds in an enable call.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetNATKeepAlive")]
		public static extern int GetNATKeepAlive(
			IntPtr pInstance,
			ref int pnNATKeepAlive);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetNATKeepAlive")]
		public static extern int SetNATKeepAlive(
			IntPtr pInstance,
			int nNATKeepAlive);

		/// <summary>
		/// Only the start of the RTP port range is exposed. No end or count accessor appears in
		/// this class.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetRtpPortStart")]
		public static extern int GetRtpPortStart(
			IntPtr pInstance,
			ref int pnRtpPortStart);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetRtpPortStart")]
		public static extern int SetRtpPortStart(
			IntPtr pInstance,
			int nRtpPortStart);

		/// <summary>
		/// This is the count that pairs with the nIndex argument of GetOutDevName. GetInDevNum
		/// plays the same role for GetInDevName.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetOutDevNum")]
		public static extern int GetOutDevNum(
			IntPtr pInstance,
			ref int pnOutDevNum);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetInDevNum")]
		public static extern int GetInDevNum(
			IntPtr pInstance,
			ref int pnInDevNum);

		/// <summary>
		/// The do-not-disturb flag crosses as a 4-byte BOOL in both directions, following the bool
		/// rule above.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetDndEnabled")]
		public static extern int GetDndEnabled(
			IntPtr pInstance,
			ref bool pbEnabled);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetDndEnabled")]
		public static extern int SetDndEnabled(
			IntPtr pInstance,
			bool bEnable);

		/// <summary>
		/// Unlike GetOutDevName, this takes no index and returns a single name. SetOutputDeviceName
		/// is its setter and takes the name as an ANSI string.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetOutputDeviceName(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szOutputDeviceName);

		public static int GetOutputDeviceName(
			IntPtr pInstance,
			out string szOutputDeviceName)
		{
			szOutputDeviceName = null;
			StringBuilder sbOutputDeviceName = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetOutputDeviceName(pInstance, sbOutputDeviceName);
			if (retVal == SipSdkDll.S_OK)
			{
				szOutputDeviceName = sbOutputDeviceName.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetOutputDeviceName")]
		public static extern int SetOutputDeviceName(
			IntPtr pInstance,
			string szOutputDeviceName);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetInputDeviceName(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szInputDeviceName);

		public static int GetInputDeviceName(
			IntPtr pInstance,
			out string szInputDeviceName)
		{
			szInputDeviceName = null;
			StringBuilder sbInputDeviceName = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetInputDeviceName(pInstance, sbInputDeviceName);
			if (retVal == SipSdkDll.S_OK)
			{
				szInputDeviceName = sbInputDeviceName.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetInputDeviceName")]
		public static extern int SetInputDeviceName(
			IntPtr pInstance,
			string szInputDeviceName);

		/// <summary>
		/// pbIsInitialized is ref, so the caller's value is replaced only by what the native side
		/// writes. Check the returned status before trusting the flag.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_IsInitialized")]
		public static extern int IsInitialized(
			IntPtr pInstance,
			ref bool pbIsInitialized);

		/// <summary>
		/// The ringtone flag and SetRingtoneFile further down are independent calls. Neither one
		/// sets the other.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetPlayRingtone")]
		public static extern int GetPlayRingtone(
			IntPtr pInstance,
			ref bool pbPlayingRingtone);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetPlayRingtone")]
		public static extern int SetPlayRingtone(
			IntPtr pInstance,
			bool bPlayRingtone);

		/// <summary>
		/// AGC, AEC and noise reduction are three independent bool switches. Each has a getter that
		/// writes through a ref BOOL and a setter that takes a BOOL by value.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetAGC")]
		public static extern int GetAGC(
			IntPtr pInstance,
			ref bool pbEnabled);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetAGC")]
		public static extern int SetAGC(
			IntPtr pInstance,
			bool bEnable);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetAEC")]
		public static extern int GetAEC(
			IntPtr pInstance,
			ref bool pbEnabled);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetAEC")]
		public static extern int SetAEC(
			IntPtr pInstance,
			bool bEnable);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetNoiseReduction")]
		public static extern int GetNoiseReduction(
			IntPtr pInstance,
			ref bool pbEnabled);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetNoiseReduction")]
		public static extern int SetNoiseReduction(
			IntPtr pInstance,
			bool bEnable);

		/// <summary>
		/// The echo tail is a plain int, forwarded unchecked, with no unit stated here.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetEchoTail")]
		public static extern int GetEchoTail(
			IntPtr pInstance,
			ref int pnEchoTail);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetEchoTail")]
		public static extern int SetEchoTail(
			IntPtr pInstance,
			int nEchoTail);

		/// <summary>
		/// Speaker and microphone volumes are plain ints forwarded unchecked in both directions. No
		/// range is enforced on the managed side.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetSpeakerVolume")]
		public static extern int GetSpeakerVolume(
			IntPtr pInstance,
			ref int pnVolume);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetSpeakerVolume")]
		public static extern int SetSpeakerVolume(
			IntPtr pInstance,
			int nVolume);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetMicrophoneVolume")]
		public static extern int GetMicrophoneVolume(
			IntPtr pInstance,
			ref int pnVolume);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetMicrophoneVolume")]
		public static extern int SetMicrophoneVolume(
			IntPtr pInstance,
			int nVolume);

		/// <summary>
		/// Mute state is a BOOL flag per direction. It is separate from the volume values, so
		/// muting does not change what GetSpeakerVolume returns on the managed side.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetSpeakerMuted")]
		public static extern int GetSpeakerMuted(
			IntPtr pInstance,
			ref bool pbMuted);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetSpeakerMuted")]
		public static extern int SetSpeakerMuted(
			IntPtr pInstance,
			bool bMute);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetMicrophoneMuted")]
		public static extern int GetMicrophoneMuted(
			IntPtr pInstance,
			ref bool pbMuted);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetMicrophoneMuted")]
		public static extern int SetMicrophoneMuted(
			IntPtr pInstance,
			bool bMute);

		/// <summary>
		/// The level comes back through a pointer to an 8-byte double. GetMicrophoneEnergy uses the
		/// same type, so the native side must write a double, not a float.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetSpeakerEnergy")]
		public static extern int GetSpeakerEnergy(
			IntPtr pInstance,
			ref double pfLevel);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetMicrophoneEnergy")]
		public static extern int GetMicrophoneEnergy(
			IntPtr pInstance,
			ref double pfLevel);

		/// <summary>
		/// Gives the count that codec numbers for SelectVoiceCodec, DeselectVoiceCodec and
		/// GetVoiceCodecName pair with.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetVoiceCodecCount")]
		public static extern int GetVoiceCodecCount(
			IntPtr pInstance,
			ref int pnCount);

		/// <summary>
		/// The state is written through a pointer to the enum's underlying int, so native values 0
		/// to 7 map to the ECallState members. nLine is forwarded unchecked.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetCallState")]
		public static extern int GetCallState(
			IntPtr pInstance,
			int nLine,
			ref SipSdkDll.ECallState pcsCallState);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetRemoteURI(
			IntPtr pInstance,
			int nLine,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szRemoteURI);

		/// <summary>
		/// Line-scoped variant of the buffer pattern: nLine goes in unchanged, and the remote URI
		/// comes back only on S_OK.
		/// </summary>
		public static int GetRemoteURI(
			IntPtr pInstance,
			int nLine,
			out string szRemoteURI)
		{
			szRemoteURI = null;
			StringBuilder sbRemoteURI = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetRemoteURI(pInstance, nLine, sbRemoteURI);
			if (retVal == SipSdkDll.S_OK)
			{
				szRemoteURI = sbRemoteURI.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// The SIP response code for one line comes back through a ref int. GetLineResponseText
		/// gives the matching text for the same line number.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetLineResponseCode")]
		public static extern int GetLineResponseCode(
			IntPtr pInstance,
			int nLine,
			ref int pnResponseCode);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetLineResponseText(
			IntPtr pInstance,
			int nLine,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szResponseText);

		/// <summary>
		/// Follows the same buffer pattern, keyed by line. Code and text are fetched in separate
		/// native calls, so they are read at different moments.
		/// </summary>
		public static int GetLineResponseText(
			IntPtr pInstance,
			int nLine,
			out string szResponseText)
		{
			szResponseText = null;
			StringBuilder sbResponseText = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetLineResponseText(pInstance, nLine, sbResponseText);
			if (retVal == SipSdkDll.S_OK)
			{
				szResponseText = sbResponseText.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// The registration response code is instance-wide and takes no line.
		/// GetRegistrationResponseText returns its text.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetRegistrationResponseCode")]
		public static extern int GetRegistrationResponseCode(
			IntPtr pInstance,
			ref int pnResponseCode);
			
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetRegistrationResponseText(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szResponseText);

		/// <summary>
		/// Uses the buffer pattern with no index. A failing status leaves szResponseText null.
		/// </summary>
		public static int GetRegistrationResponseText(
			IntPtr pInstance,
			out string szResponseText)
		{
			szResponseText = null;
			StringBuilder sbResponseText = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetRegistrationResponseText(pInstance, sbResponseText);
			if (retVal == SipSdkDll.S_OK)
			{
				szResponseText = sbResponseText.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// Logging is switched by a BOOL flag. The getter writes through ref bool under the same
		/// 4-byte rule.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetLogEnabled")]
		public static extern int GetLogEnabled(
			IntPtr pInstance,
			ref bool pbLogEnabled);

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetLogEnabled")]
		public static extern int SetLogEnabled(
			IntPtr pInstance,
			bool bLogEnable);

		/// <summary>
		/// The getters from here through GetAcceptLanguage take no line or account argument. Each
		/// repeats the GetOutDevName buffer pattern and has a matching setter that passes an ANSI
		/// string.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetDisplayName(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szDisplayName);

		public static int GetDisplayName(
			IntPtr pInstance,
			out string szDisplayName)
		{
			szDisplayName = null;
			StringBuilder sbDisplayName = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetDisplayName(pInstance, sbDisplayName);
			if (retVal == SipSdkDll.S_OK)
			{
				szDisplayName = sbDisplayName.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetDisplayName")]
		public static extern int SetDisplayName(
			IntPtr pInstance,
			string szDisplayName);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetUserID(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szUserID);

		public static int GetUserID(
			IntPtr pInstance,
			out string szUserID)
		{
			szUserID = null;
			StringBuilder sbUserID = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetUserID(pInstance, sbUserID);
			if (retVal == SipSdkDll.S_OK)
			{
				szUserID = sbUserID.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetUserID")]
		public static extern int SetUserID(
			IntPtr pInstance,
			string szUserID);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetLoginID(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szLoginID);

		public static int GetLoginID(
			IntPtr pInstance,
			out string szLoginID)
		{
			szLoginID = null;
			StringBuilder sbLoginID = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetLoginID(pInstance, sbLoginID);
			if (retVal == SipSdkDll.S_OK)
			{
				szLoginID = sbLoginID.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetLoginID")]
		public static extern int SetLoginID(
			IntPtr pInstance,
			string szLoginID);

		/// <summary>
		/// Same buffer pattern; on S_OK the password comes back as an ordinary managed string.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetPassword(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szPassword);

		public static int GetPassword(
			IntPtr pInstance,
			out string szPassword)
		{
			szPassword = null;
			StringBuilder sbPassword = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetPassword(pInstance, sbPassword);
			if (retVal == SipSdkDll.S_OK)
			{
				szPassword = sbPassword.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetPassword")]
		public static extern int SetPassword(
			IntPtr pInstance,
			string szPassword);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetRealm(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szRealm);

		public static int GetRealm(
			IntPtr pInstance,
			out string szRealm)
		{
			szRealm = null;
			StringBuilder sbRealm = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetRealm(pInstance, sbRealm);
			if (retVal == SipSdkDll.S_OK)
			{
				szRealm = sbRealm.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetRealm")]
		public static extern int SetRealm(
			IntPtr pInstance,
			string szRealm);

		/// <summary>
		/// The registration and outbound proxies are two separate string settings, each with its
		/// own getter and setter.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetRegistrationProxy(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szRegistrationProxy);

		public static int GetRegistrationProxy(
			IntPtr pInstance,
			out string szRegistrationProxy)
		{
			szRegistrationProxy = null;
			StringBuilder sbRegistrationProxy = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetRegistrationProxy(pInstance, sbRegistrationProxy);
			if (retVal == SipSdkDll.S_OK)
			{
				szRegistrationProxy = sbRegistrationProxy.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetRegistrationProxy")]
		public static extern int SetRegistrationProxy(
			IntPtr pInstance,
			string szRegistrationProxy);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetOutboundProxy(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szOutboundProxy);

		public static int GetOutboundProxy(
			IntPtr pInstance,
			out string szOutboundProxy)
		{
			szOutboundProxy = null;
			StringBuilder sbOutboundProxy = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetOutboundProxy(pInstance, sbOutboundProxy);
			if (retVal == SipSdkDll.S_OK)
			{
				szOutboundProxy = sbOutboundProxy.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetOutboundProxy")]
		public static extern int SetOutboundProxy(
			IntPtr pInstance,
			string szOutboundProxy);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetAcceptLanguage(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szAcceptLanguage);

		public static int GetAcceptLanguage(
			IntPtr pInstance,
			out string szAcceptLanguage)
		{
			szAcceptLanguage = null;
			StringBuilder sbAcceptLanguage = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetAcceptLanguage(pInstance, sbAcceptLanguage);
			if (retVal == SipSdkDll.S_OK)
			{
				szAcceptLanguage = sbAcceptLanguage.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetAcceptLanguage")]
		public static extern int SetAcceptLanguage(
			IntPtr pInstance,
			string szAcceptLanguage);

		/// <summary>
		/// Like GetRemoteURI, this is keyed by line number. GetNegotiatedPayloadType below returns
		/// the numeric counterpart for the same line.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetNegotiatedCodecName(
			IntPtr pInstance,
			int nLine,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szCodecName);
			
		public static int GetNegotiatedCodecName(
			IntPtr pInstance,
			int nLine,
			out string szCodecName)
		{
			szCodecName = null;
			StringBuilder sbCodecName = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetNegotiatedCodecName(pInstance, nLine, sbCodecName);
			if (retVal == SipSdkDll.S_OK)
			{
				szCodecName = sbCodecName.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// The payload type comes back as an int through ref. It is read separately from the codec
		/// name above.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetNegotiatedPayloadType")]
		public static extern int GetNegotiatedPayloadType(
			IntPtr pInstance,
			int nLine,
			ref int pnPayloadType);

		/// <summary>
		/// This is the count that pairs with the nIndex argument of GetLocalIP.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_GetLocalIPsCount")]
		public static extern int GetLocalIPsCount(
			IntPtr pInstance,
			ref int pnLocalIPsCount);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetLocalIP(
			IntPtr pInstance,
			int nIndex,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szLocalIP);

		public static int GetLocalIP(
			IntPtr pInstance,
			int nIndex,
			out string szLocalIP)
		{
			szLocalIP = null;
			StringBuilder sbLocalIP = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetLocalIP(pInstance, nIndex, sbLocalIP);
			if (retVal == SipSdkDll.S_OK)
			{
				szLocalIP = sbLocalIP.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// Indexed like GetLocalIP, but this class declares no separate adapter count, so the valid
		/// index range is decided natively.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetNetworkAdapter(
			IntPtr pInstance,
			int nIndex,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szNetworkAdapter);

		public static int GetNetworkAdapter(
			IntPtr pInstance,
			int nIndex,
			out string szNetworkAdapter)
		{
			szNetworkAdapter = null;
			StringBuilder sbNetworkAdapter = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetNetworkAdapter(pInstance, nIndex, sbNetworkAdapter);
			if (retVal == SipSdkDll.S_OK)
			{
				szNetworkAdapter = sbNetworkAdapter.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetIdentity(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szIdentity);

		public static int GetIdentity(
			IntPtr pInstance,
			out string szIdentity)
		{
			szIdentity = null;
			StringBuilder sbIdentity = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetIdentity(pInstance, sbIdentity);
			if (retVal == SipSdkDll.S_OK)
			{
				szIdentity = sbIdentity.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetIdentity")]
		public static extern int SetIdentity(
			IntPtr pInstance,
			string szIdentity);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_GetRingtoneFile(
			IntPtr pInstance,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szRingtoneFile);
			
		public static int GetRingtoneFile(
			IntPtr pInstance,
			out string szRingtoneFile)
		{
			szRingtoneFile = null;
			StringBuilder sbRingtoneFile = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_GetRingtoneFile(pInstance, sbRingtoneFile);
			if (retVal == SipSdkDll.S_OK)
			{
				szRingtoneFile = sbRingtoneFile.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_SetRingtoneFile")]
		public static extern int SetRingtoneFile(
			IntPtr pInstance,
			string szRingtoneFile);

		/// <summary>
		/// The URL helpers take a caller-supplied URL string as input and still require the
		/// instance pointer. Each uses the same buffer pattern for its text result.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_URLGetDisplayName(
			IntPtr pInstance,
			string szURL,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szDisplayName);

		public static int URLGetDisplayName(
			IntPtr pInstance,
			string szURL,
			out string szDisplayName)
		{
			szDisplayName = null;
			StringBuilder sbDisplayName = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_URLGetDisplayName(pInstance, szURL, sbDisplayName);
			if (retVal == SipSdkDll.S_OK)
			{
				szDisplayName = sbDisplayName.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_URLGetUserName(
			IntPtr pInstance,
			string szURL,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szUserName);

		public static int URLGetUserName(
			IntPtr pInstance,
			string szURL,
			out string szUserName)
		{
			szUserName = null;
			StringBuilder sbUserName = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_URLGetUserName(pInstance, szURL, sbUserName);
			if (retVal == SipSdkDll.S_OK)
			{
				szUserName = sbUserName.ToString();
			}
			return retVal;
		}

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_URLGetHost(
			IntPtr pInstance,
			string szURL,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szHost);

		public static int URLGetHost(
			IntPtr pInstance,
			string szURL,
			out string szHost)
		{
			szHost = null;
			StringBuilder sbHost = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_URLGetHost(pInstance, szURL, sbHost);
			if (retVal == SipSdkDll.S_OK)
			{
				szHost = sbHost.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// Unlike the other URL helpers, the port comes back through a ref int. The caller's
		/// initial value remains if the native side does not write it.
		/// </summary>
		[DllImport("VoIPSIPDll.dll", EntryPoint = "SIPSDK_URLGetPort")]
		public static extern int URLGetPort(
			IntPtr pInstance,
			string szURL,
			ref int pnPort);

		[DllImport("VoIPSIPDll.dll")]
		public static extern int SIPSDK_URLGetAOR(
			IntPtr pInstance,
			string szURL,
			[MarshalAs(UnmanagedType.LPStr)] StringBuilder szAOR);
			
		/// <summary>
		/// Same URL-helper pattern: the input URL goes in as an ANSI string, and the result is set
		/// only on S_OK.
		/// </summary>
		public static int URLGetAOR(
			IntPtr pInstance,
			string szURL,
			out string szAOR)
		{
			szAOR = null;
			StringBuilder sbAOR = new StringBuilder(SIPSDK_MAX_STRLEN);
			int retVal = SIPSDK_URLGetAOR(pInstance, szURL, sbAOR);
			if (retVal == SipSdkDll.S_OK)
			{
				szAOR = sbAOR.ToString();
			}
			return retVal;
		}

		/// <summary>
		/// These callback types carry no UnmanagedFunctionPointer attribute, so their marshalled
		/// function pointers use the platform default calling convention, which is stdcall on
		/// 32-bit Windows.
		/// </summary>
		public delegate void OnStunSuccess();

		/// <summary>
		/// Holds the last delegate passed to SetOnStunSuccessHandler. The native library keeps only
		/// a function pointer, which the garbage collector cannot see. Without this field, a lambda
		/// passed in could be collected, and a later native call through that pointer would fail.
		/// </summary>
		private static OnStunSuccess OnStunSuccessHandler;

		/// <summary>
		/// Private so that callers go through the wrapper, which keeps the delegate alive. The
		/// import returns void, so registration reports no status.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnStunSuccessHandler(
			IntPtr pInstance,
			OnStunSuccess handler);
			
		/// <summary>
		/// The field is static and shared across all instance pointers. Registering a handler for a
		/// second instance replaces the only managed reference to the handler registered for the
		/// first.
		/// </summary>
		public static void SetOnStunSuccessHandler(
			IntPtr pInstance,
			OnStunSuccess handler)
		{
			// The delegate is stored before it is handed to native code, so it is already rooted
			// if the library calls it during registration.
			OnStunSuccessHandler = handler;
			SIPSDK_SetOnStunSuccessHandler(pInstance, handler);
		}

		/// <summary>
		/// Registered the same way as OnStunSuccess. Every Set...Handler wrapper below follows the
		/// same store-then-register order.
		/// </summary>
		public delegate void OnStunFailure();

		private static OnStunFailure OnStunFailureHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnStunFailureHandler(
			IntPtr pInstance,
			OnStunFailure handler);
			
		public static void SetOnStunFailureHandler(
			IntPtr pInstance,
			OnStunFailure handler)
		{
			OnStunFailureHandler = handler;
			SIPSDK_SetOnStunFailureHandler(pInstance, handler);
		}

		/// <summary>
		/// String parameters marked LPStr arrive as managed strings converted from native ANSI char
		/// pointers when the callback runs. The handler does not receive the native memory itself.
		/// </summary>
		public delegate void OnRegistered(
			[MarshalAs(UnmanagedType.LPStr)] string localURI);

		private static OnRegistered OnRegisteredHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnRegisteredHandler(
			IntPtr pInstance,
			OnRegistered handler);

		public static void SetOnRegisteredHandler(
			IntPtr pInstance,
			OnRegistered handler)
		{
			OnRegisteredHandler = handler;
			SIPSDK_SetOnRegisteredHandler(pInstance, handler);
		}

		/// <summary>
		/// Has the same signature as OnRegistered, a single local URI string, with its own static
		/// field and its own wrapper.
		/// </summary>
		public delegate void OnUnregistered(
			[MarshalAs(UnmanagedType.LPStr)] string localURI);

		private static OnUnregistered OnUnregisteredHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnUnregisteredHandler(
			IntPtr pInstance,
			OnUnregistered handler);

		public static void SetOnUnregisteredHandler(
			IntPtr pInstance,
			OnUnregistered handler)
		{
			OnUnregisteredHandler = handler;
			SIPSDK_SetOnUnregisteredHandler(pInstance, handler);
		}

		/// <summary>
		/// cause is marshalled as the int underlying EStateCause. A native value outside 0 to 3
		/// arrives as an undefined enum value, not as an error.
		/// </summary>
		public delegate void OnRegisterFailed(
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			EStateCause cause);
			
		private static OnRegisterFailed OnRegisterFailedHandler;
		
		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnRegisterFailedHandler(
			IntPtr pInstance,
			OnRegisterFailed handler);
			
		public static void SetOnRegisterFailedHandler(
			IntPtr pInstance,
			OnRegisterFailed handler)
		{
			OnRegisterFailedHandler = handler;
			SIPSDK_SetOnRegisterFailedHandler(pInstance, handler);
		}

		/// <summary>
		/// The line callbacks pass the remote party, the local URI and an int line. That line
		/// number is the kind of value GetCallState, GetRemoteURI and GetNegotiatedCodecName take,
		/// so a handler can query line details with it.
		/// </summary>
		public delegate void OnAlerting(
			[MarshalAs(UnmanagedType.LPStr)] string from,
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			int line);
			
		private static OnAlerting OnAlertingHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnAlertingHandler(
			IntPtr pInstance,
			OnAlerting handler);

		public static void SetOnAlertingHandler(
			IntPtr pInstance,
			OnAlerting handler)
		{
			OnAlertingHandler = handler;
			SIPSDK_SetOnAlertingHandler(pInstance, handler);
		}

		public delegate void OnConnectingLine(
			[MarshalAs(UnmanagedType.LPStr)] string from,
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			int line);
			
		private static OnConnectingLine OnConnectingLineHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnConnectingLineHandler(
			IntPtr pInstance,
			OnConnectingLine handler);

		public static void SetOnConnectingLineHandler(
			IntPtr pInstance,
			OnConnectingLine handler)
		{
			OnConnectingLineHandler = handler;
			SIPSDK_SetOnConnectingLineHandler(pInstance, handler);
		}

		/// <summary>
		/// Has the same three-argument line signature as OnAlerting. Only the delegate type and the
		/// native registration function differ.
		/// </summary>
		public delegate void OnTerminatedLine(
			[MarshalAs(UnmanagedType.LPStr)] string from,
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			int line);
			
		private static OnTerminatedLine OnTerminatedLineHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnTerminatedLineHandler(
			IntPtr pInstance,
			OnTerminatedLine handler);
			   
		public static void SetOnTerminatedLineHandler(
			IntPtr pInstance,
			OnTerminatedLine handler)
		{
			OnTerminatedLineHandler = handler;
			SIPSDK_SetOnTerminatedLineHandler(pInstance, handler);
		}
			
		public delegate void OnConnectedLine(
			[MarshalAs(UnmanagedType.LPStr)] string from,
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			int line);
			
		private static OnConnectedLine OnConnectedLineHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnConnectedLineHandler(
			IntPtr pInstance,
			OnConnectedLine handler);
			   
		public static void SetOnConnectedLineHandler(
			IntPtr pInstance,
			OnConnectedLine handler)
		{
			OnConnectedLineHandler = handler;
			SIPSDK_SetOnConnectedLineHandler(pInstance, handler);
		}
			
		public delegate void OnHoldLine(
			[MarshalAs(UnmanagedType.LPStr)] string from,
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			int line);
			
		private static OnHoldLine OnHoldLineHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnHoldLineHandler(
			IntPtr pInstance,
			OnHoldLine handler);
			   
		public static void SetOnHoldLineHandler(
			IntPtr pInstance,
			OnHoldLine handler)
		{
			OnHoldLineHandler = handler;
			SIPSDK_SetOnHoldLineHandler(pInstance, handler);
		}
			
		public delegate void OnRemoteHoldLine(
			[MarshalAs(UnmanagedType.LPStr)] string from,
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			int line);
			
		private static OnRemoteHoldLine OnRemoteHoldLineHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnRemoteHoldLineHandler(
			IntPtr pInstance,
			OnRemoteHoldLine handler);
			   
		public static void SetOnRemoteHoldLineHandler(
			IntPtr pInstance,
			OnRemoteHoldLine handler)
		{
			OnRemoteHoldLineHandler = handler;
			SIPSDK_SetOnRemoteHoldLineHandler(pInstance, handler);
		}

		/// <summary>
		/// The redirect callbacks carry only localURI and line, with no from argument, unlike the
		/// other line callbacks.
		/// </summary>
		public delegate void OnRedirectSuccess(
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			int line);
			
		private static OnRedirectSuccess OnRedirectSuccessHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnRedirectSuccessHandler(
			IntPtr pInstance,
			OnRedirectSuccess handler);

		public static void SetOnRedirectSuccessHandler(
			IntPtr pInstance,
			OnRedirectSuccess handler)
		{
			OnRedirectSuccessHandler = handler;
			SIPSDK_SetOnRedirectSuccessHandler(pInstance, handler);
		}
			
		public delegate void OnRedirectFailure(
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			int line);
			
		private static OnRedirectFailure OnRedirectFailureHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnRedirectFailureHandler(
			IntPtr pInstance,
			OnRedirectFailure handler);

		public static void SetOnRedirectFailureHandler(
			IntPtr pInstance,
			OnRedirectFailure handler)
		{
			OnRedirectFailureHandler = handler;
			SIPSDK_SetOnRedirectFailureHandler(pInstance, handler);
		}
		
		/// <summary>
		/// signal is an int, while SendDTMF sends a string digit. Converting between the two forms
		/// is left to the caller.
		/// </summary>
		public delegate void OnDtmfDetected(
			[MarshalAs(UnmanagedType.LPStr)] string from,
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			int line,
			int signal);
			
		private static OnDtmfDetected OnDtmfDetectedHandler;
		
		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnDtmfDetectedHandler(
			IntPtr pInstance,
			OnDtmfDetected handler);

		public static void SetOnDtmfDetectedHandler(
			IntPtr pInstance,
			OnDtmfDetected handler)
		{
			OnDtmfDetectedHandler = handler;
			SIPSDK_SetOnDtmfDetectedHandler(pInstance, handler);
		}
			
		/// <summary>
		/// Uses the line signature shared with OnAlerting. StartPlayingAtLine and StopPlayingAtLine
		/// take a line number of the same kind.
		/// </summary>
		public delegate void OnPlayfileStop(
			[MarshalAs(UnmanagedType.LPStr)] string from,
			[MarshalAs(UnmanagedType.LPStr)] string localURI,
			int line);
			
		private static OnPlayfileStop OnPlayfileStopHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnPlayfileStopHandler(
			IntPtr pInstance,
			OnPlayfileStop handler);

		public static void SetOnPlayfileStopHandler(
			IntPtr pInstance,
			OnPlayfileStop handler)
		{
			OnPlayfileStopHandler = handler;
			SIPSDK_SetOnPlayfileStopHandler(pInstance, handler);
		}
		
		/// <summary>
		/// Carries from, subject and message, but no line or local URI, unlike the call callbacks
		/// above.
		/// </summary>
		public delegate void OnPIMIncomingMessage(
			[MarshalAs(UnmanagedType.LPStr)] string from,
			[MarshalAs(UnmanagedType.LPStr)] string subject,
			[MarshalAs(UnmanagedType.LPStr)] string message);

		private static OnPIMIncomingMessage OnPIMIncomingMessageHandler;

		[DllImport("VoIPSIPDll.dll")]
		private static extern void SIPSDK_SetOnPIMIncomingMessageHandler(
			IntPtr pInstance,
			OnPIMIncomingMessage handler);
			
		public static void SetOnPIMIncomingMessageHandler(
			IntPtr pInstance,
			OnPIMIncomingMessage handler)
		{
			OnPIMIncomingMessageHandler = handler;
			SIPSDK_SetOnPIMIncomingMessageHandler(pInstance, handler);
		}

		/// <summary>
		/// The local and remote media callbacks all share the from, localURI and line signature,
		/// each stored in its own static field.
		/// </summary>
		public delegate void OnLocalMediaStarted( 
			[MarshalAs(UnmanagedType.LPStr)] string from, 
			[MarshalAs(UnmanagedType.LPStr)] string localURI, 
			int line); 
			
		private static OnLocalMediaStarted OnLocalMediaStartedHandler; 

		[DllImport("VoIPSIPDll.dll")] 
		private static extern void SIPSDK_SetOnLocalMediaStartedHandler( 
			IntPtr pInstance, 
			OnLocalMediaStarted handler); 
			
		public static void SetOnLocalMediaStartedHandler( 
			IntPtr pInstance, 
			OnLocalMediaStarted handler) 
		{ 
			OnLocalMediaStartedHandler = handler; 
			SIPSDK_SetOnLocalMediaStartedHandler(pInstance, handler); 
		} 

		public delegate void OnLocalMediaStoped( 
			[MarshalAs(UnmanagedType.LPStr)] string from, 
			[MarshalAs(UnmanagedType.LPStr)] string localURI, 
			int line); 

		private static OnLocalMediaStoped OnLocalMediaStopedHandler; 
			
		/// <summary>
		/// No EntryPoint is set, so this method name must match the native export exactly. Renaming
		/// it, or its delegate's wrapper, must keep this import name unchanged.
		/// </summary>
		[DllImport("VoIPSIPDll.dll")] 
		private static extern void SIPSDK_SetOnLocalMediaStopedHandler( 
			IntPtr pInstance, 
			OnLocalMediaStoped handler); 
			
		public static void SetOnLocalMediaStopedHandler( 
			IntPtr pInstance, 
			OnLocalMediaStoped handler) 
		{ 
			OnLocalMediaStopedHandler = handler; 
			SIPSDK_SetOnLocalMediaStopedHandler(pInstance, handler); 
		} 

		public delegate void OnRemoteMediaStarted( 
			[MarshalAs(UnmanagedType.LPStr)] string from, 
			[MarshalAs(UnmanagedType.LPStr)] string localURI, 
			int line); 
			
		private static OnRemoteMediaStarted OnRemoteMediaStartedHandler; 
			
		[DllImport("VoIPSIPDll.dll")] 
		private static extern void SIPSDK_SetOnRemoteMediaStartedHandler( 
			IntPtr pInstance, 
			OnRemoteMediaStarted handler); 

		public static void SetOnRemoteMediaStartedHandler( 
			IntPtr pInstance, 
			OnRemoteMediaStarted handler) 
		{ 
			OnRemoteMediaStartedHandler = handler; 
			SIPSDK_SetOnRemoteMediaStartedHandler(pInstance, handler); 
		} 

		public delegate void OnRemoteMediaStoped( 
			[MarshalAs(UnmanagedType.LPStr)] string from, 
			[MarshalAs(UnmanagedType.LPStr)] string localURI, 
			int line); 

		private static OnRemoteMediaStoped OnRemoteMediaStopedHandler; 
			
		[DllImport("VoIPSIPDll.dll")] 
		private static extern void SIPSDK_SetOnRemoteMediaStopedHandler( 
			IntPtr pInstance, 
			OnRemoteMediaStoped handler); 
			
		public static void SetOnRemoteMediaStopedHandler( 
			IntPtr pInstance, 
			OnRemoteMediaStoped handler) 
		{ 
			OnRemoteMediaStopedHandler = handler; 
			SIPSDK_SetOnRemoteMediaStopedHandler(pInstance, handler); 
		} 

		/// <summary>
		/// Reports statusCode as an int and statusText as a string, together with the remote URI
		/// and the message text, so a handler can match a result to the PostPagerMessage call that
		/// sent that text.
		/// </summary>
		public delegate void OnPostPagerMessageResult( 
			[MarshalAs(UnmanagedType.LPStr)] string remoteURI, 
			[MarshalAs(UnmanagedType.LPStr)] string messageText, 
			int statusCode, 
			[MarshalAs(UnmanagedType.LPStr)] string statusText); 

		private static OnPostPagerMessageResult OnPostPagerMessageResultHandler; 

		[DllImport("VoIPSIPDll.dll")] 
		private static extern void SIPSDK_SetOnPostPagerMessageResultHandler( 
			IntPtr pInstance, 
			OnPostPagerMessageResult handler); 
			
		public static void SetOnPostPagerMessageResultHandler( 
			IntPtr pInstance, 
			OnPostPagerMessageResult handler) 
		{ 
			OnPostPagerMessageResultHandler = handler; 
			SIPSDK_SetOnPostPagerMessageResultHandler(pInstance, handler); 
		} 

		/// <summary>
		/// The four SIP message callbacks share one signature: message text, remote address and an
		/// int remote port. They cover outgoing and incoming requests and responses.
		/// </summary>
		public delegate void OnOutgoingSipRequest( 
			[MarshalAs(UnmanagedType.LPStr)] string messageText, 
			[MarshalAs(UnmanagedType.LPStr)] string remoteAddress, 
			int remotePort); 
			
		private static OnOutgoingSipRequest OnOutgoingSipRequestHandler; 

		[DllImport("VoIPSIPDll.dll")] 
		private static extern void SIPSDK_SetOnOutgoingSipRequestHandler( 
			IntPtr pInstance, 
			OnOutgoingSipRequest handler); 
			
		public static void SetOnOutgoingSipRequestHandler( 
			IntPtr pInstance, 
			OnOutgoingSipRequest handler) 
		{ 
			OnOutgoingSipRequestHandler = handler; 
			SIPSDK_SetOnOutgoingSipRequestHandler(pInstance, handler); 
		} 
		
		public delegate void OnOutgoingSipResponse( 
			[MarshalAs(UnmanagedType.LPStr)] string messageText, 
			[MarshalAs(UnmanagedType.LPStr)] string remoteAddress, 
			int remotePort); 
			
		private static OnOutgoingSipResponse OnOutgoingSipResponseHandler; 
			
		[DllImport("VoIPSIPDll.dll")] 
		private static extern void SIPSDK_SetOnOutgoingSipResponseHandler( 
			IntPtr pInstance, 
			OnOutgoingSipResponse handler); 
			
		public static void SetOnOutgoingSipResponseHandler( 
			IntPtr pInstance, 
			OnOutgoingSipResponse handler) 
		{ 
			OnOutgoingSipResponseHandler = handler; 
			SIPSDK_SetOnOutgoingSipResponseHandler(pInstance, handler); 
		} 
		
		public delegate void OnIncomingSipRequest( 
			[MarshalAs(UnmanagedType.LPStr)] string messageText, 
			[MarshalAs(UnmanagedType.LPStr)] string remoteAddress, 
			int remotePort); 
			
		private static OnIncomingSipRequest OnIncomingSipRequestHandler; 
			
		[DllImport("VoIPSIPDll.dll")] 
		private static extern void SIPSDK_SetOnIncomingSipRequestHandler( 
			IntPtr pInstance, 
			OnIncomingSipRequest handler); 
			
		/// <summary>
		/// Follows the same store-then-register order. Like every wrapper here, it replaces the
		/// previous delegate held in its static field.
		/// </summary>
		public static void SetOnIncomingSipRequestHandler( 
			IntPtr pInstance, 
			OnIncomingSipRequest handler) 
		{ 
			OnIncomingSipRequestHandler = handler; 
			SIPSDK_SetOnIncomingSipRequestHandler(pInstance, handler); 
		} 

		public delegate void OnIncomingSipResponse( 
			[MarshalAs(UnmanagedType.LPStr)] string messageText, 
			[MarshalAs(UnmanagedType.LPStr)] string remoteAddress, 
			int remotePort); 
			
		private static OnIncomingSipResponse OnIncomingSipResponseHandler; 
			
		[DllImport("VoIPSIPDll.dll")] 
		private static extern void SIPSDK_SetOnIncomingSipResponseHandler( 
			IntPtr pInstance, 
			OnIncomingSipResponse handler); 
			
		/// <summary>
		/// The last registration wrapper. Like the others it returns void, so a caller cannot tell
		/// from this call whether native registration succeeded.
		/// </summary>
		public static void SetOnIncomingSipResponseHandler( 
			IntPtr pInstance, 
			OnIncomingSipResponse handler) 
		{ 
			OnIncomingSipResponseHandler = handler; 
			SIPSDK_SetOnIncomingSipResponseHandler(pInstance, handler); 
		} 
	}
}
