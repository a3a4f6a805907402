/*
 * Identifies a web script target by the host of an absolute URL, keeping the trimmed URL it came
 * from, a title-cased name taken from that host, and per-site settings. Equality and hashing use
 * only the host, so identifiers built from different paths on one host are equal.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;

namespace CalmeMex.Windows.Scripting
{
  public class WebScriptIdentifier : IEquatable<WebScriptIdentifier>
  {
    public bool Equals(WebScriptIdentifier other)
    {
      if (ReferenceEquals(other, null)) return false;
      if(ReferenceEquals(this,other)) return true;
      // Ordinal comparison of hosts only; FullUrls and the settings do not take part.
      return string.Equals(this.BaseUrl, other.BaseUrl);
    }

    public override bool Equals(object obj)
    {
      if (ReferenceEquals(obj, null)) return false;
      if (ReferenceEquals(this, obj)) return true;
      if (obj.GetType() != GetType()) return false;
      return Equals((WebScriptIdentifier)obj);
    }

    public override int GetHashCode()
    {
      return (BaseUrl != null ? BaseUrl.GetHashCode() : 0);
    }

    public static bool operator ==(WebScriptIdentifier left, WebScriptIdentifier right)
    {
      return Equals(left, right);
    }

    public static bool operator !=(WebScriptIdentifier left, WebScriptIdentifier right)
    {
      return !Equals(left, right);
    }

    #region INSTANCE METHODS

    public WebScriptIdentifier(string url)
    {
      // Null or empty input leaves every property at its default, including a TimeoutInSeconds of
      // 0.
      if (string.IsNullOrEmpty(url))
        return;

      var cleanedVersion = url.Trim();
      // Throws when the trimmed text is not an absolute URI.
      var uri = new Uri(cleanedVersion, UriKind.Absolute);

      BaseUrl = uri.DnsSafeHost;
      Title = GetTitleFromUrl(uri.Host);
      FullUrls = new HashSet<string> { cleanedVersion };
      TimeoutInSeconds = -1;
    }

    public HashSet<string> FullUrls { get; private set; }

    public string Title { get; }

    public string BaseUrl { get; }

    #endregion INSTANCE METHODS

    #region UTILITY

    public static string GetTitleFromUrl(string url)
    {
      var match = Regex.Match(url, @"^(http://|https://)*(www.)*([A-Za-z0-9-]*)", RegexOptions.IgnoreCase);
      var title = match.Groups[3].Value;
      return CultureInfo.CurrentCulture.TextInfo.ToTitleCase(title);
    }

    #endregion UTILITY

    public int TimeoutInSeconds { get; set; }
    public bool NoAutoLogon { get; set; }
    public string PreferredUsername { get; set; }
  }
}
