/*
 * Holds the data store given at construction and declares an empty nested Ignore class.
 */
namespace Garviria.Base
{
   class SpitfireSqlStringEvaluator
   {
      public SpitfireSqlStringEvaluator(SpitfireDataStore pDataStore)
      {
         m_pDataStore = pDataStore;
      }

      public class Ignore
      {
      }

      public SpitfireDataStore m_pDataStore;
   }
}
