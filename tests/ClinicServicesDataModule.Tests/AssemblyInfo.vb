' The tests share the signed-in staff member, the system parameter file and WinForms, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
