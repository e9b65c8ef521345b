/*
 * Drives the example host end to end. One Site is created for the site folder beside the test
 * assembly, and both facts share it. Requests made through Host.Request are read back from the
 * recording Callback, while Site.Process returns the page text directly.
 */
using System;
using System.IO;
using IxneTro.AspNet;
using IxneTro.AspNet.Example;
using Xunit;

namespace IxneTro.AspNet.Tests
{
    public class HostTests
    {
        static Site site = Host.CreateSite(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site"));

        [Fact]
        public void ServesRequestsThroughSitePageAndCallback()
        {
            Callback c = Host.Request(site, "GET", "/index.html", null);
            Assert.Equal("200 OK", c.Status);
            Assert.Contains("Static page", c.BodyText);
            Assert.True(c.Ended);

            Assert.Equal("hello world", Host.Request(site, "GET", "/echo.aspx?q=hello+world", null).BodyText.Trim());
            Assert.Equal("Ann Lee", Host.Request(site, "POST", "/form.aspx", "name=Ann+Lee").BodyText.Trim());
            // An unknown page still completes normally through the callback, so no exception is
            // thrown; only the status line shows 404.
            Assert.StartsWith("404", Host.Request(site, "GET", "/missing.aspx", null).Status);
        }

        [Fact]
        public void SiteProcessReturnsPageText()
        {
            Assert.Equal("proc", site.Process("echo.aspx", "q=proc").Trim());
        }
    }
}
