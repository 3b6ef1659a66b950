' The tests work the program's windows, which want one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
