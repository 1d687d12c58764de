/*
 * Counts live users of the module. The first AddReference calls Module.InitializeModule, and the
 * Release that brings the count to zero calls Module.TerminateModule. Both take a lock on the type
 * so the count and those calls change together.
 */
using System;
using System.Threading;

internal partial class ModuleReference
{
    static int referenceCount;

    /// <summary>
    /// Going from 0 to 1 triggers initialization; later calls only increment, for example 2 becomes
    /// 3.
    /// </summary>
    public static void AddReference()
    {
        Monitor.Enter(typeof(ModuleReference));
        int previousCount = referenceCount;
        referenceCount = referenceCount + 1;
        if (previousCount == 0)
        {
            Module.InitializeModule();
        }
        Monitor.Exit(typeof(ModuleReference));
    }

    public static void Release()
    {
        Monitor.Enter(typeof(ModuleReference));
        referenceCount = referenceCount - 1;
        if (referenceCount == 0)
        {
            Module.TerminateModule();
        }
        Monitor.Exit(typeof(ModuleReference));
    }

    public ModuleReference()
    {
        AddReference();
    }

    /// <summary>
    /// Suppressing finalization first, then calling Finalize directly, runs its cleanup now on the
    /// caller's thread instead of from the garbage collector.
    /// </summary>
    public void Dispose()
    {
        GC.SuppressFinalize(this);
        Finalize();
    }
    static ModuleReference()
    {
        referenceCount = 0;
    }
}
