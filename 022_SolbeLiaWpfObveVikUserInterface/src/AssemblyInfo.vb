' The views of the ObveVik add-in's task pane: SolbeLia.Wpf's ViewFactory scans assemblies with this mark.
<Assembly: SolbeLia.Wpf.ViewAssembly>
