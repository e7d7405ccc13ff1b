' The project's shape caches (user cells, types) are shared and not made for parallel use.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
