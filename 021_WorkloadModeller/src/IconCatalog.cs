using System.CodeDom.Compiler;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;

[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
[DebuggerNonUserCode]
internal static class IconCatalog
{
    private static ResourceManager resourceManager;
    private static CultureInfo resourceCulture;
    internal static ResourceManager GetResourceManager()
    {
        if (resourceManager == null)
        {
            resourceManager = new ResourceManager(EmbeddedStringLoader.GetString(942357908), typeof(IconCatalog).Assembly);
        }
        return resourceManager;
    }

    internal static CultureInfo GetResourceCulture()
    {
        return resourceCulture;
    }

    internal static void SetResourceCulture(CultureInfo value)
    {
        resourceCulture = value;
    }

    internal static Icon LoadIcon1()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357919), resourceCulture);
    }

    internal static Icon LoadIcon2()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366288), resourceCulture);
    }

    internal static Icon LoadIcon3()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357928), resourceCulture);
    }

    internal static Icon LoadIcon4()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357951), resourceCulture);
    }

    internal static Icon LoadIcon5()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357845), resourceCulture);
    }

    internal static Icon LoadIcon6()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357859), resourceCulture);
    }

    internal static Icon LoadIcon7()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357886), resourceCulture);
    }

    internal static Icon LoadIcon8()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366272), resourceCulture);
    }

    internal static Icon LoadIcon9()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366323), resourceCulture);
    }

    internal static Icon LoadIcon10()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357770), resourceCulture);
    }

    internal static Icon LoadIcon11()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366231), resourceCulture);
    }

    internal static Icon LoadIcon12()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357787), resourceCulture);
    }

    internal static Icon LoadIcon13()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357809), resourceCulture);
    }

    internal static Icon LoadIcon14()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942358220), resourceCulture);
    }

    internal static Icon LoadIcon15()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942358234), resourceCulture);
    }

    internal static Icon LoadIcon16()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942358262), resourceCulture);
    }

    internal static Icon LoadIcon17()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366209), resourceCulture);
    }

    internal static Icon LoadIcon18()
    {
        return (Icon)GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366305), resourceCulture);
    }

}
