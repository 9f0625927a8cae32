Imports Xunit

' Mono's test host has crashed when these classes load their types on several threads at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
