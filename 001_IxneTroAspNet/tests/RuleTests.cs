/*
 * Pins the text rules of Page, Site and AspNetRequest without a web server: header and
 * server-variable parsing, virtual directories, path mapping, server-variable lookup order, and
 * protocol and remote-name answers. Objects are built with new, and HostAnswers stands in for the
 * host so its answers can change within a test.
 */
using System;
using System.Web;
using IxneTro.AspNet;
using IxneTro.AspNet.Example;
using Xunit;

namespace IxneTro.AspNet.Tests
{
    public class RuleTests
    {
        /// <summary>A host callback that answers server variables and may replace a mapped path.</summary>
        class HostAnswers : Callback, IAspNetPageCallback
        {
            public string Variable;
            public string Mapped;
            string IAspNetPageCallback.GetServerVariable(string name) { return Variable; }
            /// <summary>
            /// The explicit interface members replace the base Callback's empty answers for calls
            /// made through IAspNetPageCallback. Mapped left null keeps the library's own mapping.
            /// </summary>
            void IAspNetPageCallback.MapPath(string path, ref string MappedPath) { if (Mapped != null) MappedPath = Mapped; }
        }

        [Fact]
        public void ProcessWithoutSiteFails()
        {
            Page page = new Page();
            // With no Site, Process reports failure through its return value and ErrorMessage.
            Assert.False(page.Process());
            Assert.Equal("Site can not be null.", page.ErrorMessage);
        }

        [Fact]
        public void RawRequestHeadersSplitKnownAndUnknown()
        {
            Page page = new Page();
            Assert.Null(page.GetKnownRequestHeader(HttpWorkerRequest.HeaderHost));
            // Header names are trimmed and matched without case. A value keeps everything after
            // the first colon, a repeated unknown header keeps its last value and spelling, and a
            // line with no colon is dropped.
            page.RawRequestHeaders = " Host : a:80\r\nX-Tag: one\r\nx-tag: two:2\r\nno colon";
            Assert.Equal("a:80", page.GetKnownRequestHeader(HttpWorkerRequest.HeaderHost));
            Assert.Equal("two:2", page.GetUnknownRequestHeader("X-TAG"));
            string[][] unknown = page.GetUnknownRequestHeaders();
            Assert.Single(unknown);
            Assert.Equal(new[] { "x-tag", "two:2" }, unknown[0]);

            page.RawRequestHeaders = "";
            Assert.Null(page.GetKnownRequestHeader(HttpWorkerRequest.HeaderHost));
            Assert.Empty(page.GetUnknownRequestHeaders());
        }

        [Fact]
        public void ServerVariablesAndVirtualDirectoriesTextForms()
        {
            Site site = new Site();
            // Keys match without case and the last duplicate wins. The line without an equals sign
            // is dropped, so two lines remain.
            site.ServerVariables = "HTTPS=off\r\nX=a=b\r\nX=c\r\nnoequals";
            Assert.Equal("off", site.GetServerVariable("https"));
            Assert.Equal("c", site.GetServerVariable("x"));
            Assert.Equal(2, site.ServerVariables.Split(new[] { "\r\n" }, StringSplitOptions.None).Length);
            site.ServerVariables = null;
            Assert.Equal("", site.ServerVariables);

            // A lone newline also separates entries. Names are stored lowercased, a path keeps
            // text after the first equals sign, and an unknown name gives empty text.
            site.VirtualDirectories = "Pics=D:\\p\nDocs=E:\\d=1";
            Assert.Equal("D:\\p", site.GetVirtualDirectoryPath("PICS"));
            Assert.Equal("E:\\d=1", site.GetVirtualDirectoryPath("docs"));
            Assert.Equal("", site.GetVirtualDirectoryPath("none"));
            Assert.Contains("pics=D:\\p", site.VirtualDirectories);
        }

        [Fact]
        public void MapPathFollowsAppPathVirtualDirectoriesAndHost()
        {
            Site site = new Site();
            site.AppPath = "shop";
            site.AppPathTranslated = "C:\\web";
            site.SetVirtualDirectoryPath("pics", "D:\\p");
            HostAnswers host = new HostAnswers();
            Page page = new Page();
            page.Site = site;
            page.Callback = host;
            AspNetRequest request = new AspNetRequest(site, page);

            // Under AppPath shop, paths map below AppPathTranslated whatever their case. The app
            // root, with or without a slash, and an empty path map to the folder itself.
            Assert.Equal("C:\\web\\img\\a.gif", request.MapPath("/Shop/img/a.gif"));
            Assert.Equal("C:\\web", request.MapPath("/shop/"));
            Assert.Equal("C:\\web", request.MapPath(""));
            Assert.Equal("D:\\p\\a.gif", request.MapPath("/pics/a.gif"));
            // A path outside the app and every virtual directory maps to empty text, unless the
            // host's MapPath supplies a path.
            Assert.Equal("", request.MapPath("/other/a.gif"));
            host.Mapped = "F:\\x";
            Assert.Equal("F:\\x", request.MapPath("/other/a.gif"));

            site.AppPath = "";
            host.Mapped = null;
            Assert.Equal("C:\\web\\other\\a.gif", request.MapPath("/other/a.gif"));
            site.AppPathTranslated = "C:\\";
            Assert.Equal("C:\\", request.MapPath("/"));
        }

        [Fact]
        public void ServerVariableLookupOrder()
        {
            Site site = new Site();
            HostAnswers host = new HostAnswers();
            Page page = new Page();
            page.Site = site;
            page.Callback = host;
            page.RawRequestHeaders = "Host: h";
            AspNetRequest request = new AspNetRequest(site, page);

            // Lookup order is the host callback first, then the site's list matched without case,
            // then a built-in default. An empty host answer counts as none.
            site.ServerVariables = "server_protocol=HTTP/1.1";
            host.Variable = "HTTP/2";
            Assert.Equal("HTTP/2", request.GetServerVariable("SERVER_PROTOCOL"));
            host.Variable = "";
            Assert.Equal("HTTP/1.1", request.GetServerVariable("SERVER_PROTOCOL"));
            site.ServerVariables = "";
            Assert.Equal("HTTP/1.0", request.GetServerVariable("SERVER_PROTOCOL"));
            // ALL_RAW yields the raw request headers only under the upper-case name.
            Assert.Equal("Host: h", request.GetServerVariable("ALL_RAW"));
            Assert.Null(request.GetServerVariable("all_raw"));
        }

        [Fact]
        public void ProtocolAndRemoteNameReachTheRequest()
        {
            Site site = new Site();
            Page page = new Page();
            page.Site = site;
            page.RemoteAddress = "10.1.2.3";
            AspNetRequest request = new AspNetRequest(site, page);

            Assert.False(request.IsSecure());
            Assert.Equal("10.1.2.3", request.GetRemoteName());
            page.Protocol = "HTTPS";
            page.RemoteName = "client.example";
            Assert.True(request.IsSecure());
            Assert.Equal("client.example", request.GetRemoteName());
        }
    }
}
