namespace SolbeLia.Scripting
{
    using SolbeLia.Interfaces.Scripting;

    /// <summary>
    /// ScriptHostImplementationFactory class
    /// </summary>
    internal class ScriptHostImplementationFactory
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ScriptHostImplementationFactory"/> class.
        /// Private Constructor to prevent unnecessary object creation.
        /// </summary>
        private ScriptHostImplementationFactory()
        {
        }

        /// <summary>
        /// Creates the implementation.
        /// </summary>
        /// <param name="Language">The language - one of VB, C#, J#, VBScript or JScript</param>
        /// <returns>IScriptHostImplementation object</returns>
        public static IScriptHostImplementation CreateImplementation(string Language)
        {
            // Invariant upper-casing makes matching case-insensitive and independent of culture,
            // so "c#", "vbscript" and "JScript" all match. A null language throws
            // NullReferenceException here.
            switch (Language.ToUpper(System.Globalization.CultureInfo.InvariantCulture))
            {
                case "VB":
                case "C#":
                case "J#":
                    return new CodeDomScriptHostImplementation();

                case "VBSCRIPT":
                case "JSCRIPT":
                    // Only scripting JScript and VBScript
                    // on 32-bit operating system as WScript is not available
                    // on 64-bit operating system.
                    if (Is64BitOS)
                    {
                        throw new WScriptNotSupportedOn64bitOSException();
                    }

                    // Break leads to the WScript implementation below; only the two script
                    // languages on a 32-bit process reach it.
                    break;
                
                default:
                    throw new InvalidScriptLanguageException();
            }
            
            return new WScriptScriptHostImplementation();
        }

        /// <summary>
        /// Gets a value indicating whether this instance is running on 64-bit OS.
        /// </summary>
        /// <value><c>true</c> if 64-bit; otherwise, <c>false</c>.</value>
        private static bool Is64BitOS
        {
            get
            {
                return System.Runtime.InteropServices.Marshal.SizeOf(typeof(System.IntPtr)) == 8;
            }
        }
    }
}
