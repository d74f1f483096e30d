// The tests share the one main window of the program, as its users share it: they run one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
