/*
 * Chooses the template for a license manager page by its ListType. Named-user and cloud-floating
 * lists get their own templates, and any other list type, or a specific template left unset, falls
 * back to DefaultTemplate. Items that are not a LicenseManagerPageDataContext get null.
 */
using LicenseUtility.GUI;
using System.Windows;
using System.Windows.Controls;

namespace LicenseUtility.GUI
{
    public class ListTypeTemplateSelector : DataTemplateSelector
    {
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            if (item is not LicenseManagerPageDataContext pageContext)
                return null;

            DataTemplate template = null;

            switch (pageContext.ListType)
            {
                case LicenseListType.NamedUser:
                    template = NamedUserTemplate;
                    break;
                case LicenseListType.CloudFloating:
                    template = CloudFloatingTemplate;
                    break;
            }

            return template ?? DefaultTemplate;
        }

        public DataTemplate DefaultTemplate { get; set; }
        public DataTemplate NamedUserTemplate { get; set; }
        public DataTemplate CloudFloatingTemplate { get; set; }
    }
}
