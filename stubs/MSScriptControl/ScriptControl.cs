// Stands in for MSScriptControl.ScriptControl, the Windows COM Script Control (msscript.ocx) that runs
// VBScript and JScript. There is no script engine here: the control keeps what the caller sets and
// refuses to load or evaluate script, so the caller reports the failure as it does for any other error.
namespace MSScriptControl
{
    using System;
    using System.Collections;
    using System.Collections.Generic;

    public class ScriptControl
    {
        private readonly Procedures _procedures = new Procedures();
        private readonly Dictionary<string, object> _objects = new Dictionary<string, object>();

        public bool AllowUI { get; set; }

        public string Language { get; set; }

        public Procedures Procedures
        {
            get { return _procedures; }
        }

        public object CodeObject
        {
            get { throw Refusal(); }
        }

        public void AddCode(string code)
        {
            throw Refusal();
        }

        public void AddObject(string name, object instance, bool addMembers)
        {
            _objects[name] = instance;
        }

        public object Eval(string expression)
        {
            throw Refusal();
        }

        public void Reset()
        {
            _objects.Clear();
        }

        private NotSupportedException Refusal()
        {
            return new NotSupportedException(string.Format(
                "The Script Control is not available on this system: {0} cannot be run.", Language));
        }
    }

    /// <summary>The procedures of the loaded code; none, as no code is loaded.</summary>
    public class Procedures : IEnumerable
    {
        private readonly List<Procedure> _items = new List<Procedure>();

        public IEnumerator GetEnumerator()
        {
            return _items.GetEnumerator();
        }
    }

    public class Procedure
    {
        public string Name { get; set; }

        public int NumArgs { get; set; }
    }
}
