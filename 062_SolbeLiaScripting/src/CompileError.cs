namespace SolbeLia.Scripting {
    /// <summary>
    /// Describes an error found while compiling the script.
    /// </summary>
    public class CompileError {
        /// <summary>
        /// The description.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// The line number of the error.
        /// </summary>
        public int LineNumber { get; set; }

        /// <summary>
        /// The column of the error.
        /// </summary>
        public int Column { get; set; }
    }
}
