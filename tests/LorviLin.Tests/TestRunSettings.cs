// Several tests point Mono's emulated registry at a folder of their own (MONO_REGISTRY_PATH, HOME):
// run the tests one at a time so that none of them sees another's registry.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
