' The database tests share the signed-in session of FoundationConnstr: they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
