' The broker's desktop is one per process, as on the user's machine: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
