' The tests make WinForms windows: under Mono they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
