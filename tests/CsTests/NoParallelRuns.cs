// Forms made on two test threads at once (frmRun in the cancel tests) break Mono's drawing library
// now and then, so no test runs in parallel, as in VbTests.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
