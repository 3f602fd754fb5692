' The demo forms share one UI thread, the mouse and the clipboard: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
