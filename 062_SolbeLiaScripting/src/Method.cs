namespace SolbeLia.Scripting {   
    /// <summary>
    /// Defines a method.
    /// </summary>
    public class Method {
        /// <summary>
        /// define a method
        /// </summary>
        public Method() {
            // The collection is created once here and Parameters has no setter, so callers add to
            // this instance and it is never null.
            _parameters = new ParameterCollection();
        }

        #region Properties

        /// <summary>
        /// The name of the method.
        /// </summary>
        public string Name {
            get;
            set;
        }

        ParameterCollection _parameters;
        /// <summary>
        /// The parameters of the method.
        /// </summary>
        public ParameterCollection Parameters {
            get {
                return _parameters;
            }
        }
        #endregion
    }
}
