using Xunit;

// The tests share the client's static state and the X display, so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
