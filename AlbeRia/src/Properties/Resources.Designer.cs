namespace AlbeRia.Properties
{
    /// <summary>
    /// Strongly typed access to the images of Resources.resx.
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("AlbeRia.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture { get; set; }

        internal static global::System.Drawing.Bitmap ZalreRoHeaderMidScaled => (global::System.Drawing.Bitmap)ResourceManager.GetObject("ZalreRoHeaderMidScaled", Culture);

        internal static global::System.Drawing.Bitmap RedCircle => (global::System.Drawing.Bitmap)ResourceManager.GetObject("RedCircle", Culture);

        internal static global::System.Drawing.Bitmap GreenCircle => (global::System.Drawing.Bitmap)ResourceManager.GetObject("GreenCircle", Culture);
    }
}
