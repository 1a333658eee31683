' The tests share one stand-in server port and the signed-in state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
