' The tests share one database, one log folder and one WinForms message loop, so they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
