using System.Globalization;
using System.Resources;

[System.Diagnostics.DebuggerNonUserCode]
[System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
internal sealed class AppInfo
{
    private static ResourceManager resourceMan;
    private static CultureInfo resourceCulture;

    internal static ResourceManager GetResourceManager()
    {
        if (object.ReferenceEquals(resourceMan, null))
        {
            ResourceManager temp = new ResourceManager("FlowCollector.Properties.AppInfo", typeof(AppInfo).Assembly);
            resourceMan = temp;
        }
        return resourceMan;
    }

    internal static CultureInfo GetCulture()
    {
        return resourceCulture;
    }

    internal static void SetCulture(CultureInfo value)
    {
        resourceCulture = value;
    }

    internal static string ApplicationName()
    {
        return GetResourceManager().GetString("Text1", resourceCulture);
    }

    internal static string GetPlainFileNameFormat()
    {
        return GetResourceManager().GetString("Text2", resourceCulture);
    }

    internal static string GetZipFileNameFormat()
    {
        return GetResourceManager().GetString("Text3", resourceCulture);
    }

    internal static string ServiceFolderName()
    {
        return GetResourceManager().GetString("Text4", resourceCulture);
    }

    internal static string ConsoleSwitch()
    {
        return GetResourceManager().GetString("Text5", resourceCulture);
    }

    internal static string DefaultServiceName()
    {
        return GetResourceManager().GetString("Text6", resourceCulture);
    }

    internal static string FileSwitch()
    {
        return GetResourceManager().GetString("Text7", resourceCulture);
    }

    internal static string GetGzipFileNameFormat()
    {
        return GetResourceManager().GetString("Text8", resourceCulture);
    }

    internal static string GetZipEntryName()
    {
        return GetResourceManager().GetString("Text9", resourceCulture);
    }

    internal static string RegistrationSwitch()
    {
        return GetResourceManager().GetString("Text10", resourceCulture);
    }
}
