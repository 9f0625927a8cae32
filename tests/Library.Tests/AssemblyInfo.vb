Imports Xunit

' Mono's registry has crashed when test classes read and write it on several threads at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
