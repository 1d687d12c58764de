/*
 * Supplies item properties on demand: GetDeferredValue computes a value only when asked, and
 * CreateDelegate wraps it in a DeferredValueCallback to hand out.
 */
using System.Security;

using Garviria.Data;

namespace Garviria.Base
{
   [SuppressUnmanagedCodeSecurityAttribute]
   class DeferredSpitfireProperties
   {
      public DeferredSpitfireProperties(ItemId pItemId, Link[] links)
      {
         m_pItemId = pItemId;
         m_links = links;
      }
      
      public object GetDeferredValue(FieldId id)
      {
         // Only the three field ids below give a value; any other id returns null. The active
         // ancestors and descendants are derived from m_links when requested.
         if (id == Item.FieldActiveAncestors)
         {
            return Module.GetActiveLinkedItems(m_links, LinkType.Ancestors);
         }
         
         if (id == Item.FieldActiveDescendants)
         {
            return Module.GetActiveLinkedItems(m_links, LinkType.Descendants);
         }
         
         if (id == Item.FieldLinks)
         {
            // Array.Clone makes a shallow copy, so a caller who reorders or replaces elements of
            // the result leaves m_links unchanged.
            return m_links.Clone();
         }
         
         return null;
      }
      
      public DeferredValueCallback CreateDelegate()
      {
         return new DeferredValueCallback(GetDeferredValue);
      }
      
      ItemId m_pItemId;
      Link[] m_links;
   }
}
