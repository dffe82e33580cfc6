/// <summary>
/// Holds ten setting names as static strings, each fetched from StringCache by a numeric id when
/// the class is first used. Settings uses SettingKey09 as the XML element name for its mode value,
/// so that element name depends on this lookup.
/// </summary>
internal static class ConfigNames
{
    public static string SettingKey01 = StringCache.GetString(888340222);
    public static string SettingKey02 = StringCache.GetString(888340106);
    public static string SettingKey03 = StringCache.GetString(888337036);
    public static string SettingKey04 = StringCache.GetString(888337050);
    public static string SettingKey05 = StringCache.GetString(888337072);
    public static string SettingKey06 = StringCache.GetString(888340119);
    public static string SettingKey07 = StringCache.GetString(888340133);
    public static string SettingKey08 = StringCache.GetString(888340147);
    public static string SettingKey09 = StringCache.GetString(888340159);
    public static string SettingKey10 = StringCache.GetString(888340048);
}
