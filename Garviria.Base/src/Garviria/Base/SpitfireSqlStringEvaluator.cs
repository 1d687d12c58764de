/*
 * Keeps the SpitfireDataStore given to its constructor in m_pDataStore.
 */
using Garviria.Data;

namespace Garviria.Base
{
	internal class SpitfireSqlStringEvaluator
	{
		private class Ignore
		{}

		private SpitfireDataStore m_pDataStore;

		public SpitfireSqlStringEvaluator(SpitfireDataStore pDataStore)
		{
			m_pDataStore = pDataStore;
		}
	}
}
