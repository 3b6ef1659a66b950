' The voting engine's plug-in lists, profile, security and log are the program's globals: one test
' at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
