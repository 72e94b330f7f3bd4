' Mono's class loader can deadlock when test classes load types in parallel: the tests run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
