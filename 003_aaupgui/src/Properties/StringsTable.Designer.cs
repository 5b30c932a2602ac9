namespace aaup_gui.Properties
{
    /// <summary>
    /// The strings of StringsTable.resx.
    /// </summary>
    internal class StringsTable
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new global::System.Resources.ResourceManager("aaup_gui.Properties.StringsTable", typeof(StringsTable).Assembly);
                }
                return resourceMan;
            }
        }

        internal static string DefaultMessageBoxCaption { get { return ResourceManager.GetString("DefaultMessageBoxCaption"); } }
        internal static string MessageWindowYesLabel { get { return ResourceManager.GetString("MessageWindowYesLabel"); } }
        internal static string MessageWindowNoLabel { get { return ResourceManager.GetString("MessageWindowNoLabel"); } }
        internal static string MessageWindowOKLabel { get { return ResourceManager.GetString("MessageWindowOKLabel"); } }
        internal static string MessageWindowCancelLabel { get { return ResourceManager.GetString("MessageWindowCancelLabel"); } }
        internal static string MessageWindowHelpLabel { get { return ResourceManager.GetString("MessageWindowHelpLabel"); } }
    }
}
