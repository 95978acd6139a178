' The open forms and the Idle event are shared by every thread of a test run, so test classes that
' open dialogs and close them on Idle must not run at the same time: no test runs in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
