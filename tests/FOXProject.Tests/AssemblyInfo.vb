' The commands set the WinForms cursor, which is used from one thread at a time, as in the editor.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
