namespace CyvaRex.Properties
{
    /// <summary>
    /// The program's resources (the form's own images stay in ViewImageForm.resx).
    /// </summary>
    internal static class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("CyvaRex.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }
    }
}
