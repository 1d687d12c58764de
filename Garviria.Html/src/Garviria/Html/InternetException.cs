/*
 * Exception that carries a numeric error code next to its message; the constants name a few codes
 * a catcher can compare against ErrorCode.
 */
using System;
namespace Garviria.Html
{
    
    
    public class InternetException : Exception
    {
        
        public const int NameNotResolved = 12007;
        
        public const int SecurityCertificateDateInvalid = 12037;
        
        public const int SecurityCertificateNameInvalid = 12038;
        
        public const int InvalidCertificateAuthority = 12045;
        
        public const int InvalidServerResponse = 12152;
        
        /// <summary>
        /// Any integer is accepted and kept as given; nothing restricts it to the named constants.
        /// </summary>
        private int errorCode;
        
        public InternetException(string message, int errorCode) : 
                base(message)
        {
            this.errorCode = errorCode;
        }
        
        public int ErrorCode
        {
            get
            {
                return this.errorCode;
            }
        }
    }
}
