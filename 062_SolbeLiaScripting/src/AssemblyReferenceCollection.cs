using System.Collections.ObjectModel;

namespace SolbeLia.Scripting
{
	/// <summary>
	/// This collection of assemblies are references in the scipt
	/// code Using block.
	/// </summary>
	public class AssemblyReferenceCollection : Collection<AssemblyReference>
	{
	}
}
