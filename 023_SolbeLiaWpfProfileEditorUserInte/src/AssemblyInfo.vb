<Assembly: SolbeLia.Wpf.ViewAssembly>
