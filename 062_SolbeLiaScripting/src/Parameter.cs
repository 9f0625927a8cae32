namespace SolbeLia.Scripting {
    /// <summary>
    /// Describes a Method Parameter.
    /// </summary>
    public class Parameter {

        #region Properties
        /// <summary>
        /// The name of the type as used in the declaration.
        /// </summary>
        public string ParameterTypeName {
            // This holds the type name exactly as written in the declaration text; it is not
            // resolved to a Type.
            get;
            set;
        }

        /// <summary>
        /// The name of the parameter.
        /// </summary>
        public string Name {
            get;
            set;
        }
        #endregion
    }
}
