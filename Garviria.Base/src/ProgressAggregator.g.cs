using System.Security;
using Odb;
//
// Implementation for post-processing callbacks as per ProgressCallBack.
// Aggregates progress from multiple independent progress callbacks
//  although it loses information with the simple double representation
//
internal class ProgressAggregator {
    private double fMainProgressBase;
    private double fSubProgressAmount;
    private Garviria.Data.ItemOperationProgressCallback fMainProgress;

    public ProgressAggregator(double mainProgressBase,
   double subProgressAmount,
   Garviria.Data.ItemOperationProgressCallback pMainProgress) {
        fMainProgressBase = mainProgressBase;
        fSubProgressAmount = subProgressAmount;
        fMainProgress = pMainProgress;
    }

    public void ItemOperationProgressCallback(double percentComplete) {
        if (fMainProgress != null) {
            fMainProgress((fSubProgressAmount * .01 * percentComplete) + fMainProgressBase);
        }
    }
}
