namespace WelroNex.MireVia.Ui.Properties
{
    /// <summary>
    /// Strongly typed access to the viewer's resources (Properties/Resources.resx).
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("WelroNex.MireVia.Ui.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap close_purple_48
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("close_purple_48"); }
        }
    }
}
