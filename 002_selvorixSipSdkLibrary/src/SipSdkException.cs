/*
 * Converts nonzero SDK result codes into exceptions that keep the code in HResult.
 */
namespace selvorix.SipSdkLibrary {
    public class SipSdkException : System.Exception {
        public static void Check(int hResult) {
            if (hResult != 0) {
                throw new SipSdkException(hResult);
            }
        }
        /// <summary>
        /// Private, so Check is the only way to create one.
        /// </summary>
        private SipSdkException(int hResult) : base("SIP SDK failed") {
            HResult = hResult;
        }
    }
}
