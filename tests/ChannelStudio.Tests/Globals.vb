Imports Xunit

' The tests share MainMod's global state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
