using Xunit;

// The suite's runtime (RARuntime) is one per process: test classes that set it up run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
