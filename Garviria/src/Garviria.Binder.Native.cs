using System.Windows.Forms;
using System.Xml.Serialization;
using Garviria.Data;
using Garviria.Ink;
using Garviria.IBinder;

/// <summary>
/// Aggregates the progress of the item download and the file download.
/// </summary>
internal class ProgressAggregator
{
    private double       fMainProgressBase;
    private double       fSubProgressAmount;
    private ItemOperationProgressCallback fMainProgress;

    /// <summary>
    /// Initializes an instance of the aggregator.  
    /// </summary>
    /// <param name="mainProgressBase">What the global progress is at when this callback is made</param>
    /// <param name="subProgressAmount">How much more progress will be done when this callback is finished</param>
    /// <param name="pMainProgress">The caller's callback method to keep informed about progress</param>
    public ProgressAggregator(double mainProgressBase, double subProgressAmount, ItemOperationProgressCallback pMainProgress)
    {
        fMainProgressBase = mainProgressBase;
        // The amount is in the caller's percentage units and is scaled by percentComplete / 100,
        // so base plus the amount should not go past 100 if the caller expects 0 to 100.
        fSubProgressAmount = subProgressAmount;
        fMainProgress = pMainProgress;
    }

    /// <summary>
    /// A method to callback when a progress event occurs.  This just translates the progress into
    /// the universe at large that is the callers frame of reference.
    /// </summary>
    /// <param name="percentComplete">How much progress was just made.</param>
    public void ItemOperationProgressCallback(double percentComplete)
    {
        // With no caller callback, sub-step progress is dropped silently, so a null callback is
        // allowed.
        if (this.fMainProgress != null)
        {
            // Maps a sub-step percentage into the caller's overall range: 0 gives the base, 100
            // gives base plus the amount. With a base of 40 and an amount of 20, a sub-step at 50%
            // reports 40 + 20 * .01 * 50 = 50.
            this.fMainProgress((this.fSubProgressAmount * .01 * percentComplete) + this.fMainProgressBase);
        }
    }
}

/// <summary>
/// Aggregates the progress of the an index build operation and the document add operation. 
/// </summary>
internal class IndexRebuildProgressAggregator
{
    private double       fMainProgressBase;
    private double       fSubProgressAmount;
    private ItemOperationProgressCallback fMainProgress;

    /// <summary>
    /// Initializes an instance of the aggregator.  
    /// </summary>
    /// <param name="mainProgressBase">What the global progress is at when this callback is made</param>
    /// <param name="subProgressAmount">How much more progress will be done when this callback is finished</param>
    /// <param name="pMainProgress">The caller's callback method to keep informed about progress</param>
    public IndexRebuildProgressAggregator(double mainProgressBase, double subProgressAmount, ItemOperationProgressCallback pMainProgress)
    {
        fMainProgressBase = mainProgressBase;
        fSubProgressAmount = subProgressAmount;
        fMainProgress = pMainProgress;
    }

    /// <summary>
    /// A method to callback when a progress event occurs.  This just translates the progress into
    /// the universe at large that is the callers frame of reference.
    /// </summary>
    /// <param name="percentComplete">How much progress was just made.</param>
    public void ItemOperationProgressCallback(double percentComplete)
    {
        if (this.fMainProgress != null)
        {
            // Same mapping as the item download aggregator: the index rebuild's 0 to 100 is
            // squeezed into the span from the base to base plus the amount. With a base of 10 and
            // an amount of 30, a rebuild at 100% reports 40.
            this.fMainProgress((this.fSubProgressAmount * .01 * percentComplete) + this.fMainProgressBase);
        }
    }
}

/// <summary>
/// Represents a deferred zipped blob object.  You must call
/// CreateDelegate to create the actual delegate that can be dropped into a DeferredValue.  You must keep the instance
/// of this class alive until you use the delegate created by CreateDelegate.
/// </summary>
[System.Security.SuppressUnmanagedCodeSecurityAttribute()]
internal partial class DeferredZipBlob
{
    private SpitfireBlob     m_pZippedData;
    
    /// <summary>
    /// Initializes an instance of a DeferredZipBlob object with the Spitfire blob object that contains
    /// the pre-zipped data.
    /// </summary>
    /// <param name="pZippedData">The spitfire blob to be referenced when the delegate is called.</param>
    public DeferredZipBlob(SpitfireBlob pZippedData)
    {
        // The blob is held until GetDeferredValue runs, and is not read before then.
        this.m_pZippedData = pZippedData;
    }

    /// <summary>
    /// This method creates a DeferredValueCallback object to callback when a value is to be deferred.
    /// </summary>
    public DeferredValueCallback CreateDelegate()
    {
        // The delegate holds a reference to this instance, so the instance and its blob stay alive
        // while the delegate is reachable.
        return new DeferredValueCallback(this.GetDeferredValue);
    }
}
