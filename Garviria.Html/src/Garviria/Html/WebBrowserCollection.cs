/*
 * Keeps an ordered, unsynchronized list of browser objects behind the non-generic ICollection
 * interface. Add, Remove and Clear change the list, and the indexer returns entries in insertion
 * order.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
namespace Garviria.Html
{
    public class WebBrowserCollection : ICollection
    {
        
        /// <summary>
        /// An untyped ArrayList, but entries arrive only through Add, which takes IWebBrowser.
        /// </summary>
        private ArrayList items;
        
        public virtual IEnumerator GetEnumerator()
        {
            return this.items.GetEnumerator();
        }
        
        public virtual int Count
        {
            get
            {
                return this.items.Count;
            }
        }
        
        /// <summary>
        /// Reports false, and SyncRoot returns the collection itself, so callers sharing it across
        /// threads must lock on SyncRoot themselves.
        /// </summary>
        public virtual bool IsSynchronized
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }
        
        public virtual object SyncRoot
        {
            get
            {
                return this;
            }
        }
        
        public virtual void CopyTo(Array array, int index)
        {
            ((ICollection)(this.items)).CopyTo(array, index);
        }
        
        /// <summary>
        /// ArrayList throws ArgumentOutOfRangeException for an index outside 0 to Count - 1; a null
        /// entry comes back as null.
        /// </summary>
        public IWebBrowser this[int i]
        {
            get
            {
                return this.items[i] as IWebBrowser;
            }
        }
        
        public WebBrowserCollection()
        {
            this.items = new ArrayList();
        }
        
        /// <summary>
        /// Duplicates and null are accepted, and each duplicate counts separately in Count.
        /// </summary>
        public void Add(IWebBrowser webBrowser)
        {
            this.items.Add(webBrowser);
        }
        
        /// <summary>
        /// Removes only the first entry equal to the argument and does nothing if none matches.
        /// </summary>
        public void Remove(IWebBrowser webBrowser)
        {
            this.items.Remove(webBrowser);
        }
        
        public void Clear()
        {
            this.items.Clear();
        }
    }
}
