[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
internal sealed class Labels {
    private static global::System.Resources.ResourceManager resourceMan;
    private static global::System.Globalization.CultureInfo resourceCulture;
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
    internal static global::System.Resources.ResourceManager GetResourceManager() {
        if ((object.ReferenceEquals(resourceMan, null))) {
            global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager(StringCache.GetString(888335805), typeof(Labels).Assembly);
            resourceMan = temp;
        }
        return resourceMan;
    }
    
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
    internal static global::System.Globalization.CultureInfo GetCulture() {
        return resourceCulture;
    }
    
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
    internal static void SetCulture(global::System.Globalization.CultureInfo value) {
        resourceCulture = value;
    }
    
    internal static string GetLabel01() {
        return GetResourceManager().GetString(StringCache.GetString(888335706), resourceCulture);
    }
    
    internal static string GetLabel02() {
        return GetResourceManager().GetString(StringCache.GetString(888335730), resourceCulture);
    }
    
    internal static string GetLabel03() {
        return GetResourceManager().GetString(StringCache.GetString(888335631), resourceCulture);
    }
    
    internal static string GetLabel04() {
        return GetResourceManager().GetString(StringCache.GetString(888335669), resourceCulture);
    }
    
    internal static string GetLabel05() {
        return GetResourceManager().GetString(StringCache.GetString(888336076), resourceCulture);
    }
    
    internal static string GetLabel06() {
        return GetResourceManager().GetString(StringCache.GetString(888336101), resourceCulture);
    }
    
    internal static string GetLabel07() {
        return GetResourceManager().GetString(StringCache.GetString(888336124), resourceCulture);
    }
    
    internal static string GetLabel08() {
        return GetResourceManager().GetString(StringCache.GetString(888336022), resourceCulture);
    }
    
    internal static string GetLabel09() {
        return GetResourceManager().GetString(StringCache.GetString(888336037), resourceCulture);
    }
    
    internal static string GetLabel10() {
        return GetResourceManager().GetString(StringCache.GetString(888336051), resourceCulture);
    }
    
    internal static string GetLabel11() {
        return GetResourceManager().GetString(StringCache.GetString(888335944), resourceCulture);
    }
    
    internal static string GetLabel12() {
        return GetResourceManager().GetString(StringCache.GetString(888335965), resourceCulture);
    }
    
    internal static string GetLabel13() {
        return GetResourceManager().GetString(StringCache.GetString(888335982), resourceCulture);
    }
    
    internal static string GetLabel14() {
        return GetResourceManager().GetString(StringCache.GetString(888335883), resourceCulture);
    }
    
    internal static string GetLabel15() {
        return GetResourceManager().GetString(StringCache.GetString(888335902), resourceCulture);
    }
    
    internal static string GetLabel16() {
        return GetResourceManager().GetString(StringCache.GetString(888335928), resourceCulture);
    }
    
    internal static string GetLabel17() {
        return GetResourceManager().GetString(StringCache.GetString(888336339), resourceCulture);
    }
    
    internal static string GetLabel18() {
        return GetResourceManager().GetString(StringCache.GetString(888336361), resourceCulture);
    }
    
    internal static string GetLabel19() {
        return GetResourceManager().GetString(StringCache.GetString(888336379), resourceCulture);
    }
    
    internal static string GetLabel20() {
        return GetResourceManager().GetString(StringCache.GetString(888336271), resourceCulture);
    }
    
    internal static string GetLabel21() {
        return GetResourceManager().GetString(StringCache.GetString(888336292), resourceCulture);
    }
    
    internal static string GetLabel22() {
        return GetResourceManager().GetString(StringCache.GetString(888336195), resourceCulture);
    }
    
    internal static string GetLabel23() {
        return GetResourceManager().GetString(StringCache.GetString(888336216), resourceCulture);
    }
    
    internal static string GetLabel24() {
        return GetResourceManager().GetString(StringCache.GetString(888336238), resourceCulture);
    }
    
    internal static string GetLabel25() {
        return GetResourceManager().GetString(StringCache.GetString(888336143), resourceCulture);
    }
    
    internal static string GetLabel26() {
        return GetResourceManager().GetString(StringCache.GetString(888336168), resourceCulture);
    }
}
