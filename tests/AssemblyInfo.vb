' Config, CultureConfiguration and CurrencyConverter keep their state in Shared fields.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
