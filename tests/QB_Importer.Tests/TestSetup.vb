' Forms, settings files and the program folder are shared state: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
