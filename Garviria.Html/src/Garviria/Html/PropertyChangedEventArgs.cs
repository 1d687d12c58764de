/*
 * Event data naming the property that changed, as a read-only string stored exactly as passed,
 * null included.
 */
using System;
namespace Garviria.Html
{
    public class PropertyChangedEventArgs : EventArgs
    {
        
        private string property;
        
        public PropertyChangedEventArgs(string property)
        {
            this.property = property;
        }
        
        public string Property
        {
            get
            {
                return this.property;
            }
        }
    }
}
