using System;

namespace SolbeLia.Scripting {
    /// <summary>
    /// Indicates that the compilation could not be reached.
    /// </summary>
    [Serializable]
    public class ScriptHostException : Exception {
        #region Construction
        /// <summary>
        /// Construct the original exception.
        /// </summary>
        public ScriptHostException() {
        }

        /// <summary>
        /// Construct the exception given a message.
        /// </summary>
        /// <param name="message">The message to use.</param>
        public ScriptHostException(string message) : base(message){
        }

        /// <summary>
        /// Construct the exception given a message and inner exception.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="inner">The inner exception.</param>
        public ScriptHostException(string message, Exception inner) : base(message, inner) {
        }

        /// <summary>
        /// Construct to serialization constructor.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected ScriptHostException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context) {
        }
        #endregion
    }

    /// <summary>
    /// Indicates that the scripting language is not supported in this environment.
    /// </summary>
    [Serializable]
    public class InvalidScriptLanguageException : ScriptHostException {
        #region Construction
        /// <summary>
        /// Construct the exception.
        /// </summary>
        public InvalidScriptLanguageException() { 
        }

        /// <summary>
        /// Construct the exception given a message.
        /// </summary>
        /// <param name="message">The message to use.</param>
        public InvalidScriptLanguageException(string message) : base(message){
        }

        /// <summary>
        /// Construct the exception given a message and inner exception.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="inner">The inner exception.</param>
        public InvalidScriptLanguageException(string message, Exception inner) : base(message, inner) {
        }

        /// <summary>
        /// Construct to serialization constructor.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected InvalidScriptLanguageException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { 
        }
        #endregion
    }

    /// <summary>
    /// Indicates that the script source is not valid and will not compile.
    /// </summary>
    [Serializable]
    public class ScriptCompilationException : ScriptHostException {
        #region Construction
        /// <summary>
        /// Construct the exception.
        /// </summary>
        public ScriptCompilationException() {
        }

        /// <summary>
        /// Construct the exception given a message.
        /// </summary>
        /// <param name="message">The message to use.</param>
        public ScriptCompilationException(string message)
            : base(message) {
        }

        /// <summary>
        /// Construct the exception given a compiler errors collection and a message.
        /// </summary>
        /// <param name="compileErrors">Then compile errors.</param>
        /// <param name="message">The message.</param>
        public ScriptCompilationException(string message, CompileErrorCollection compileErrors)
            : base(message) {
            // Only this constructor sets the errors, so CompileErrors is null after every other
            // constructor, including deserialization.
            this._compileErrors = compileErrors;
        }

        /// <summary>
        /// Construct the exception given a message and inner exception.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="inner">The inner exception.</param>
        public ScriptCompilationException(string message, Exception inner)
            : base(message, inner) {
        }

        /// <summary>
        /// Construct to serialization constructor.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected ScriptCompilationException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context) {
        }
        #endregion

        #region Properties
        /// <summary>
        /// This field is not written by the serialization constructor, so the errors are not
        /// carried across serialization.
        /// </summary>
        CompileErrorCollection _compileErrors;
        /// <summary>
        /// The compilation errors encountered.
        /// </summary>
        public CompileErrorCollection CompileErrors {
            get {
                return _compileErrors;
            }
        }
        #endregion
    }

    /// <summary>
    /// Indicates that the script could not be invoked.
    /// </summary>
    [Serializable]
    public class ScriptInvocationException : ScriptHostException {
        #region Construction
        /// <summary>
        /// Construct the original constructor.
        /// </summary>
        public ScriptInvocationException() {
        }

        /// <summary>
        /// Construct the exception given a message.
        /// </summary>
        /// <param name="message">The message to use.</param>
        public ScriptInvocationException(string message) : base(message) {
        }

        /// <summary>
        /// Construct the exception given a message and inner exception.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="inner">The inner exception.</param>
        public ScriptInvocationException(string message, Exception inner) : base(message, inner) {
        }

        /// <summary>
        /// Construct to serialization constructor.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected ScriptInvocationException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context) {
        }
        #endregion
    }
}
