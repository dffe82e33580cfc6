/*
 * Holds eleven named string settings plus a free-form key/value table, and converts them to and
 * from an XML document whose root is configuration. ToXml writes one child element per field and
 * puts the table under additionalSettings. FromXml reads the same element names back into a new
 * instance and keeps the initial values for anything missing. FormatDate and ParseDate convert
 * dates with the sortable 's' pattern.
 */
using System;
using System.Collections.Generic;
using System.Xml;

internal sealed class Settings
{
    public string xmlVersion = "1.0.0.0";
    public string host = string.Empty;
    public string port = string.Empty;
    public string database = string.Empty;
    public string userName = string.Empty;
    public string password = string.Empty;
    public string timeout = string.Empty;
    public string culture = string.Empty;
    public string timeFormat = string.Empty;
    public string region = string.Empty;
    public string mode = string.Empty;
    /// <summary>
    /// Written under additionalSettings with each key used as an element name, so a key that is not
    /// a valid XML name makes ToXml throw.
    /// </summary>
    public Dictionary<string, string> values = new Dictionary<string, string>();

    private XmlNode AppendElement(string name, string text, XmlDocument document, XmlNode parent)
    {
        if (parent == null)
        {
            // A null parent means the document root.
            parent = document.DocumentElement;
        }
        XmlElement newChild = document.CreateElement(name);
        newChild.InnerText = text;
        parent.AppendChild(newChild);
        return newChild;
    }

    public string GetValue(string key, string defaultValue)
    {
        string str;
        if (!this.values.TryGetValue(key, out str))
        {
            str = defaultValue;
        }
        return str;
    }

    public XmlDocument ToXml()
    {
        XmlDocument document = new XmlDocument();
        document.LoadXml(@"<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?><configuration />");
        document.CreateXmlDeclaration("1.0", string.Empty, string.Empty);
        // Element names differ from field names: database holds port, authentication holds
        // database, localtime holds timeout, impersonation holds region, message holds timeFormat
        // and retrydelay holds culture. FromXml pairs them the same way, so change both together.
        this.AppendRootElement("version", this.xmlVersion, document);
        this.AppendRootElement("address", this.host, document);
        this.AppendRootElement("database", this.port, document);
        this.AppendRootElement("authentication", this.database, document);
        this.AppendRootElement("username", this.userName, document);
        this.AppendRootElement("password", this.password, document);
        this.AppendRootElement("impersonation", this.region, document);
        this.AppendRootElement("localtime", this.timeout, document);
        this.AppendRootElement("message", this.timeFormat, document);
        this.AppendRootElement("retrydelay", this.culture, document);
        this.AppendRootElement(ConfigNames.SettingKey09, this.mode, document);
        XmlNode node = this.AppendRootElement("additionalSettings", string.Empty, document);
        foreach (KeyValuePair<string, string> pair2 in this.values)
        {
            this.AppendElement(pair2.Key, pair2.Value, document, node);
        }
        return document;
    }

    private XmlNode AppendRootElement(string name, string text, XmlDocument document)
    {
        return this.AppendElement(name, text, document, null);
    }

    private static void ReadNode(XmlDocument source, string path, ref string value)
    {
        try
        {
            XmlDocument document = source;
            // For a missing element, SelectSingleNode returns null and the resulting exception is
            // swallowed, so the field keeps the value it already had.
            value = document.DocumentElement.SelectSingleNode(path).InnerText;
        }
        catch
        {
        }
    }

    public static Settings FromXml(XmlDocument source)
    {
        Settings config = new Settings();
        ReadNode(source, "version", ref config.xmlVersion);
        ReadNode(source, "address", ref config.host);
        ReadNode(source, "database", ref config.port);
        ReadNode(source, "authentication", ref config.database);
        ReadNode(source, "username", ref config.userName);
        ReadNode(source, "password", ref config.password);
        ReadNode(source, "localtime", ref config.timeout);
        ReadNode(source, "impersonation", ref config.region);
        ReadNode(source, "message", ref config.timeFormat);
        ReadNode(source, "retrydelay", ref config.culture);
        ReadNode(source, ConfigNames.SettingKey09, ref config.mode);
        config.values.Clear();
        try
        {
            // The loop stops early if additionalSettings is missing or if two children share a
            // name and Add throws. values then keeps whatever was added before that point.
            foreach (XmlNode current in source.DocumentElement.SelectSingleNode("additionalSettings").ChildNodes)
            {
                config.values.Add(current.Name, current.InnerText);
            }
        }
        catch
        {
        }
        return config;
    }

    public static string FormatDate(DateTime value)
    {
        // The 's' pattern writes yyyy-MM-ddTHH:mm:ss with no zone, which ParseDate reads back.
        return value.ToString("s");
    }

    public static DateTime ParseDate(string value)
    {
        DateTime time;
        // Surrounding spaces are trimmed. Text not in that exact pattern leaves time at
        // DateTime.MinValue, which is returned with no error.
        DateTime.TryParseExact(value.Trim(), "s", null, System.Globalization.DateTimeStyles.AssumeLocal, out time);
        return time;
    }
}
