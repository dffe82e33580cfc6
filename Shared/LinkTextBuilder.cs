using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace QuataRo.Shared.Components.Helpers
{
    /// <summary>Fills a LinkLabel from text that marks its links as &lt;a href="data"&gt;text&lt;/a&gt;; each link carries its href as LinkData.</summary>
    public static class LinkTextBuilder
    {
        private static readonly Regex Anchor = new Regex("<a\\s+href\\s*=\\s*[\"']([^\"']*)[\"']\\s*>(.*?)</a>", RegexOptions.IgnoreCase | RegexOptions.Singleline);

        public static void SetLinkText(LinkLabel label, string text)
        {
            text = text ?? string.Empty;
            var plain = new StringBuilder();
            var links = new List<LinkLabel.Link>();
            int last = 0;
            foreach (Match m in Anchor.Matches(text))
            {
                plain.Append(text, last, m.Index - last);
                links.Add(new LinkLabel.Link(plain.Length, m.Groups[2].Length, m.Groups[1].Value));
                plain.Append(m.Groups[2].Value);
                last = m.Index + m.Length;
            }
            plain.Append(text, last, text.Length - last);
            label.Text = plain.ToString();
            label.Links.Clear();
            foreach (LinkLabel.Link link in links) label.Links.Add(link);
        }
    }
}
