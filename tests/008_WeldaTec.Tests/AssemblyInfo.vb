' The tests show forms and close the message boxes of the code under test; they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
