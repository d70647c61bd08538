// Mono's WinForms driver is set up by the first thread that makes a window; tests that make
// windows run one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
