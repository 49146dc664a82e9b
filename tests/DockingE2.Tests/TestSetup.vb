' The program keeps its state in shared globals (g_Setting, g_AppLog, the databases beside the exe),
' so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
