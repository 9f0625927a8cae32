' SolbeLia.Cad holds component processors, so ComponentProcessorFactory lists and creates them from it.
<Assembly: ComponentProcessorAssembly()>
