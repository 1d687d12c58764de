/*
 * Event data with one read-only flag telling whether privacy is impacted.
 */
using System;
using System.Runtime.InteropServices;
namespace Garviria.Html
{
    public class PrivacyImpactedStateChangedEventArgs : EventArgs
    {
        
        private bool privacyImpacted;
        
        public PrivacyImpactedStateChangedEventArgs([MarshalAs(UnmanagedType.U1)] bool privacyImpacted)
        {
            this.privacyImpacted = privacyImpacted;
        }
        
        public bool PrivacyImpacted
        {
            // Returned as a one-byte boolean, matching how the constructor receives it.
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.privacyImpacted;
            }
        }
    }
}
