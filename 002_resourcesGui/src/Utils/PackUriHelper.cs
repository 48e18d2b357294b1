namespace resourcesGui.Utils
{
    public static class PackUriHelper
    {
        /// <summary>
        /// Pack URI of an image compiled as a resource of this assembly under Images/, e.g.
        /// ("BannerFull", "png") gives "pack://application:,,,/resourcesGui;component/Images/BannerFull.png".
        /// </summary>
        public static string GetImageUri(string name, string extension)
        {
            var assemblyName = typeof(PackUriHelper).Assembly.GetName().Name;
            return "pack://application:,,,/" + assemblyName + ";component/Images/" + name + "." + extension;
        }
    }
}
