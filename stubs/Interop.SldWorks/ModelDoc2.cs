// Stands in for SldWorks.ModelDoc2 of the older SolidWorks interop (Interop.SldWorks): the document type that
// CW2007Export's cComponentData hands out. The interop names the type only; it calls none of its members.
namespace SldWorks
{
    public interface ModelDoc2
    {
    }
}
