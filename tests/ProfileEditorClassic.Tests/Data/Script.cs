public class Script : SolbeLia.Scripting.ScriptBase
{
    public Script(SolbeLia.Interfaces.Scripting.ObjectReferenceCollection r) : base(r) {}
    public string PartNumber(string prefix, int index) { return prefix + index; }
}
