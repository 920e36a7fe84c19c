' The pages share one secretariat; a user's code change walks every secretariat database, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
