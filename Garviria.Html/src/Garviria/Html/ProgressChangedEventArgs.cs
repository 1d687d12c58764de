/*
 * Event data holding the current progress and its maximum, both read-only.
 */
using System;
namespace Garviria.Html
{
    public class ProgressChangedEventArgs : EventArgs
    {
        
        private int progress;
        
        private int progressMax;
        
        /// <summary>
        /// Neither value is checked, so progress may exceed progressMax and progressMax may be
        /// zero; a reader computing a fraction, such as 50 of 200 giving 25%, must guard the zero
        /// case itself.
        /// </summary>
        public ProgressChangedEventArgs(int progress, int progressMax)
        {
            this.progress = progress;
            this.progressMax = progressMax;
        }
        
        public int Progress
        {
            get
            {
                return this.progress;
            }
        }
        
        public int ProgressMax
        {
            get
            {
                return this.progressMax;
            }
        }
    }
}
