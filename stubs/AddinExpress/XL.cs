// Stands in for Add-in Express (AddinExpress.XL): the add-in imports the namespace and uses nothing from it.
namespace AddinExpress.XL
{
    internal static class Placeholder { }
}
