using System.CodeDom.Compiler;
using System.Diagnostics;
using System.Globalization;
using System.Resources;

[DebuggerNonUserCode]
[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
internal sealed class LocalizedStrings
{
    private static ResourceManager resourceManager;
    private static CultureInfo resourceCulture;

    internal static ResourceManager GetResourceManager()
    {
        if (object.ReferenceEquals(resourceManager, null))
        {
            ResourceManager manager = new ResourceManager(StringCache.GetString(888334761), typeof (LocalizedStrings).Assembly);
            resourceManager = manager;
        }
        return resourceManager;
    }

    internal static CultureInfo GetResourceCulture() => resourceCulture;

    internal static void SetResourceCulture(CultureInfo value) => resourceCulture = value;

    internal static string LocalizedString01() => GetResourceManager().GetString(StringCache.GetString(888334681), resourceCulture);

    internal static string LocalizedString02() => GetResourceManager().GetString(StringCache.GetString(888334698), resourceCulture);

    internal static string LocalizedString03() => GetResourceManager().GetString(StringCache.GetString(888334715), resourceCulture);

    internal static string LocalizedString04() => GetResourceManager().GetString(StringCache.GetString(888334600), resourceCulture);

    internal static string LocalizedString05() => GetResourceManager().GetString(StringCache.GetString(888334616), resourceCulture);

    internal static string LocalizedString06() => GetResourceManager().GetString(StringCache.GetString(888334629), resourceCulture);

    internal static string LocalizedString07() => GetResourceManager().GetString(StringCache.GetString(888334643), resourceCulture);

    internal static string LocalizedString08() => GetResourceManager().GetString(StringCache.GetString(888335043), resourceCulture);

    internal static string LocalizedString09() => GetResourceManager().GetString(StringCache.GetString(888335054), resourceCulture);

    internal static string LocalizedString10() => GetResourceManager().GetString(StringCache.GetString(888335069), resourceCulture);
}
