' The program keeps its core objects in module MMain, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
