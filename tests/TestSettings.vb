' The product's forms and its global state (mGlob) are shared by all tests, and Mono's Windows Forms
' is not safe to build from several threads at once: the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
