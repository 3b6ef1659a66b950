' The tests show forms and dialogs on the one UI of the process: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
