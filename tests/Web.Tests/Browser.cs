using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;

namespace Web.Tests
{
    /// <summary>
    /// A browser-like client of the running site (WEB_URL, started by run.sh): keeps the session
    /// cookie, follows redirects and posts forms back with their hidden fields.
    /// </summary>
    public class Browser
    {
        public static readonly string Site = Environment.GetEnvironmentVariable("WEB_URL") ?? "http://127.0.0.1:8080/";
        public static readonly string DbServer = Environment.GetEnvironmentVariable("DB_SERVER") ?? "127.0.0.1,14330";
        readonly HttpClient client = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() });

        public string Url { get; private set; }
        public string Html { get; private set; }

        public string Get(string page)
        {
            return Read(client.GetAsync(Site + page).Result);
        }

        /// <summary>Posts just the given fields to a page, as the pages' scripts do.</summary>
        public string Post(string page, Dictionary<string, string> fields)
        {
            return Read(client.PostAsync(Site + page, new FormUrlEncodedContent(fields)).Result);
        }

        /// <summary>Posts the current page's form to its own address with the given fields added.</summary>
        public string Post(Dictionary<string, string> fields)
        {
            Dictionary<string, string> form = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(Html, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]*\" value=\"([^\"]*)\""))
                form[m.Groups[1].Value] = WebUtility.HtmlDecode(m.Groups[2].Value);
            foreach (KeyValuePair<string, string> f in fields) form[f.Key] = f.Value;
            return Read(client.PostAsync(Url, new FormUrlEncodedContent(form)).Result);
        }

        string Read(HttpResponseMessage response)
        {
            Url = response.RequestMessage.RequestUri.ToString();
            Html = response.Content.ReadAsStringAsync().Result;
            return Html;
        }

        /// <summary>The value of an input of the current page.</summary>
        public string Value(string id)
        {
            Match m = Regex.Match(Html, "<input[^>]*id=\"" + id + "\"[^>]*>");
            Match v = Regex.Match(m.Value, "value=\"([^\"]*)\"");
            return WebUtility.HtmlDecode(v.Groups[1].Value);
        }

        /// <summary>Makes sure this year has a secretariat, through the setup page.</summary>
        public static void EnsureSecretariat()
        {
            Browser b = new Browser();
            b.Get("Management.aspx?ID=1");
            b.Post(new Dictionary<string, string> { { "btnDefineDabirkhane", "x" } });
            b.Post(new Dictionary<string, string> { { "txtName", "دبیرخانه آزمون" }, { "txtDatabaseName", "WEBTEST" }, { "btnSave", "x" } });
        }

        /// <summary>Logs in as the setup's admin (1/100) to the first secretariat of this year.</summary>
        public string LogIn(string user = "1", string password = "100")
        {
            Get("pLogin.aspx");
            return Post(new Dictionary<string, string> { { "txtUserName", user }, { "txtPassword", password }, { "btnLogin", "ورود" } });
        }
    }
}
