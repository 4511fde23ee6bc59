// The controls share one message loop: the tests run one after the other.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
