using Xunit;

// The form's tests share one UI thread's dialogs, the stand-ins and the databases: one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
