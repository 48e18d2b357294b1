/*
 * Chooses a data template for each server row: Flex rows get FlexeraTemplate and all other rows
 * get DefaultTemplate, and a Flex row falls back to DefaultTemplate while FlexeraTemplate is
 * unset. Items that are not ServerData get null.
 */
using System.Windows;
using System.Windows.Controls;

namespace resourcesGui.Network
{
    public class NetworkTypeTemplateSelector : DataTemplateSelector
    {
        public DataTemplate DefaultTemplate { get; set; }
        public DataTemplate FlexeraTemplate { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            var serverData = item as ServerData;
            if (serverData == null)
            {
                return null;
            }

            DataTemplate result = null;
            if (serverData.LicenseSystem == LicenseSystem.Flex)
            {
                result = FlexeraTemplate;
            }

            return result ?? DefaultTemplate;
        }
    }
}
