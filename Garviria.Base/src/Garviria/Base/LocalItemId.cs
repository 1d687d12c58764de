using System;
using Garviria.Data;

namespace Garviria.Base
{
	/// <summary>
	/// The entry number of an item in its Spitfire folder, carried in a change row at each value
	/// instance; 0 when the item does not exist there.
	/// </summary>
	internal sealed class LocalItemId
	{
		private static readonly FieldId sm_pFieldLocalItemId = FieldId.Register(new Garviria.PlugIn.DottedType("Spitfire"), "Spitfire:LocalItemId", typeof(uint));

		private LocalItemId()
		{
		}

		public static uint GetLocalItemId(Row pRow, ValueInstance instance)
		{
			return pRow.HasValue(sm_pFieldLocalItemId, instance) ? (uint)pRow[sm_pFieldLocalItemId, instance] : 0u;
		}

		public static void SetLocalItemId(Row pRow, ValueInstance instance, uint unLocalItemId)
		{
			pRow[sm_pFieldLocalItemId, instance] = unLocalItemId;
		}

		public static void RemoveLocalItemId(Row pRow, ValueInstance instance)
		{
			pRow[sm_pFieldLocalItemId, instance] = null;
		}

		/// <summary>
		/// Moves the local ids of one change row into another that replaces it.
		/// </summary>
		public static void TransferLocalItemId(Row pFrom, Row pTo)
		{
			foreach (ValueInstance instance in new ValueInstance[] { ValueInstance.Previous, ValueInstance.Current })
			{
				if (pFrom.HasValue(sm_pFieldLocalItemId, instance) && !pTo.HasValue(sm_pFieldLocalItemId, instance))
					SetLocalItemId(pTo, instance, GetLocalItemId(pFrom, instance));
			}
		}
	}
}
