' The add-on keeps its state in shared modules (APP_Globals, the config path, the scale line), so the
' tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
