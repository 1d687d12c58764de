using Xunit;

// The editors are WinForms controls on one display: tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
