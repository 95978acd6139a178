' The forms' tests close the dialogs they open by looking at the open forms, which all test threads
' share: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
