/*
 * Answers deferred field lookups for one item from its link array: active ancestors come from
 * links of any type, active descendants from structural links only, and the links field from a
 * copy of the array. CreateDelegate hands GetDeferredValue out as a DeferredValueCallback.
 */
using Garviria.Data;

namespace Garviria.Base
{
	[System.Security.SuppressUnmanagedCodeSecurityAttribute()]
	internal class DeferredSpitfireProperties {
		private ItemId			m_pItemId;
		private	Link[]			m_links;

		public DeferredSpitfireProperties(ItemId pItemId,Link[] links)
		{
			m_pItemId = pItemId;
			m_links = links;
		}
		public object GetDeferredValue(FieldId id)
		{
			if(id == Item.FieldActiveAncestors)
				return Module.GetActiveLinkedItems(m_links,LinkType.Any);
			if(id == Item.FieldActiveDescendants)
				return Module.GetActiveLinkedItems(m_links,LinkType.Structural);
			if(id == Item.FieldLinks)
				return m_links.Clone();

			return null;
		}
		public DeferredValueCallback CreateDelegate()
		{
			return new DeferredValueCallback(GetDeferredValue);
		}
	}
}
