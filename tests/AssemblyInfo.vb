' Parallel WinForms tests crash Mono: run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
