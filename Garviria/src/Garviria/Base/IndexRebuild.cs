/*
 * Declares helpers for index rebuilds: a progress scaler and two plain holders that carry data to
 * rebuild threads.
 */
using System;

using Garviria.Data;

namespace Garviria.Base
{
   internal class FolderIndexRebuildProgressAggregator
   {
      public FolderIndexRebuildProgressAggregator(double mainProgressBase, double subProgressAmount, ItemOperationProgressCallback pMainProgress)
      {
         fMainProgressBase = mainProgressBase;
         fSubProgressAmount = subProgressAmount;
         fMainProgress = pMainProgress;
      }
      
      /// <summary>
      /// Maps a sub-step percentage into its share of the overall progress. For example, base 40,
      /// amount 20 and 50 percent give 20 × 0.01 × 50 + 40 = 50. When there is no main callback,
      /// nothing is reported.
      /// </summary>
      public void ItemOperationProgressCallback(double percentComplete)
      {
         if (fMainProgress != null)
         	fMainProgress(fSubProgressAmount * 0.01 * percentComplete + fMainProgressBase);
      }

      private double fMainProgressBase;
      private double fSubProgressAmount;
      private ItemOperationProgressCallback fMainProgress;
   }

   /// <summary>
   /// Field-only holders; whatever receives them reads the connector or data store together with
   /// its progress object.
   /// </summary>
   internal class ReindexThreadData
   {
      public CSpitfireConnector Connector;
      public ReindexProgress Progress;
   }

   internal class RebuildFullTextIndexThreadData
   {
      public SpitfireDataStore DataStore;
      public FullTextIndexRebuildProgress Progress;
   }
}
