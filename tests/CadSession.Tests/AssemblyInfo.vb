Imports Xunit

' Mono's type loader has crashed when test classes load the command model on several threads at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
