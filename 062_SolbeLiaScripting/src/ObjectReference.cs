using System;

namespace SolbeLia.Scripting {
    /// <summary>
	/// Object references are may be added to the scripting environment.
	/// For example, the user may be planning to use a logging component
	/// in the script, in which case the logging would be made available here.
	/// </summary>
    public class ObjectReference {
        /// <summary>
		/// By default, object references may be named as you wish, but there is
		/// a caveat: When using an IDE (integrated development environment) , the
		/// IntelliSense in your script cannot predict names you assign to the
		/// objects.
		/// </summary>
        public string Name { get; set; }

        /// <summary>
		/// Access to the actual object during script execution.
		/// </summary>
        public object Instance { get; set; }

        /// <summary>
		/// This may be helpful information to the author of the script.
		/// </summary>
        public Type InstanceType { get; set; }

        /// <summary>
        /// constructor
        /// </summary>
        public ObjectReference() {
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="name"></param>
        /// <param name="instance"></param>
        public ObjectReference(string name, object instance) {
            // Name must be non-null if this reference is placed in the collection given to
            // ActualScriptBase, because GetObject calls Name.Equals on every entry it scans.
            this.Name = name;
            this.Instance = instance;
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="name"></param>
        /// <param name="instance"></param>
        /// <param name="instanceType"></param>
        public ObjectReference(string name, object instance, Type instanceType) {
            // InstanceType is stored as given and never checked against Instance, so it only
            // describes the object and is not used to look it up.
            this.Name = name;
            this.Instance = instance;
            this.InstanceType = instanceType;
        }
    }
}
