/*
 * Rescales a sub-operation's 0–100 progress into a slice of an overall progress callback.
 */
namespace Garviria.Base
{
	internal class ProgressAggregator
	{
		private double								fMainProgressBase;
		private double								fSubProgressAmount;
		private Data.ItemOperationProgressCallback	fMainProgress;
		public ProgressAggregator(double mainProgressBase,double subProgressAmount,Data.ItemOperationProgressCallback pMainProgress)
		{
			fMainProgressBase = mainProgressBase;
			fSubProgressAmount = subProgressAmount;
			fMainProgress = pMainProgress;
		}
		public void ItemOperationProgressCallback(double percentComplete)
		{
			if(fMainProgress != null)
			{
				// Example: base 2, amount 95 and a sub-report of 50 give 95*0.01*50+2 = 49.5, so 0
				// and 100 map to 2 and 97. With a null callback, reports are dropped.
				fMainProgress(((fSubProgressAmount*.01) * percentComplete) + fMainProgressBase);
			}
		}
	}
}
