/*
 * Event data holding one read-only SecureLockIcon value, stored as passed at construction.
 */
using System;
namespace Garviria.Html
{
    public class SetSecureLockIconEventArgs : EventArgs
    {
        
        private SecureLockIcon secureLockIcon;
        
        public SetSecureLockIconEventArgs(SecureLockIcon secureLockIcon)
        {
            this.secureLockIcon = secureLockIcon;
        }
        
        public SecureLockIcon SecureLockIcon
        {
            get
            {
                return this.secureLockIcon;
            }
        }
    }
}
