' The tests share the game's module state and its window, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
