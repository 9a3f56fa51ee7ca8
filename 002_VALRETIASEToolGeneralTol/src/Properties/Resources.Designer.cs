namespace VALRETIA.SETool.GeneralTol.Properties
{
    /// <summary>The tool's images (Properties/Resources.resx), as the resource designer makes them.</summary>
    [global::System.Runtime.CompilerServices.CompilerGenerated()]
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal Resources()
        {
        }

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("VALRETIA.SETool.GeneralTol.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap Save => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Save");

        internal static global::System.Drawing.Bitmap Remove => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Remove");
    }
}
