/*
 * Scales a sub-operation's progress into a slice of an overall progress callback.
 */
using System.Security;

using Garviria.Data;
using Garviria.Base;
using Garviria.Ink;
using Garviria.PlugIn;

namespace Garviria.Base
{
   class ProgressAggregator
   {
      public ProgressAggregator(double mainProgressBase, double subProgressAmount, ItemOperationProgressCallback pMainProgress)
      {
         fMainProgressBase = mainProgressBase;
         fSubProgressAmount = subProgressAmount;
         fMainProgress = pMainProgress;
      }
      
      /// <summary>
      /// For example, base 0, amount 25 and 100 percent report 25 × 0.01 × 100 + 0 = 25. When there
      /// is no main callback, the call does nothing.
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
}
