namespace SolbeLia.Scripting
{
    using SolbeLia.Interfaces;

    /// <summary>
    /// The selection members that <see cref="ScriptInvoker"/> calls, over the properties that
    /// SolbeLia.Interfaces gives a selection.
    /// </summary>
    internal static class SelectionExtensions
    {
        extension(ISelectionInfo info)
        {
            /// <summary>
            /// The key of the selected item, with its configuration.
            /// </summary>
            public string Key
            {
                get { return ((SelectionInfoBase)info).get_Key(true); }
            }
        }

        public static void SetParameterValue(this ISelection selection, string parameterPath, ParameterValue value)
        {
            selection.set_ParameterValue(parameterPath, value);
        }

        public static void SetParameterValue(this ISelection selection, string parameterPath, string configurationName, ParameterValue value)
        {
            selection.set_ParameterValue(parameterPath, configurationName, value);
        }
    }
}
