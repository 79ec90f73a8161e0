/*
 * Requests Test.aspx from a running site and checks that the returned markup contains the post
 * form and the main container div.
 */
using System;
using System.Net.Http;
using System.Threading.Tasks;
using Xunit;

public class TestPageTests
{
    // The site that the README's start command serves; SITE_URL points elsewhere.
    static readonly string Site = Environment.GetEnvironmentVariable("SITE_URL") ?? "http://localhost:8080";

    [Fact]
    public async Task TestPageShowsItsFormAndContainer()
    {
        // A non-success HTTP status makes this call throw, so the test fails before any assertion
        // runs.
        string html = await new HttpClient().GetStringAsync(Site + "/Test.aspx");
        // Assert.Contains looks for an exact substring, so attribute order, quoting and spacing
        // must match exactly.
        Assert.Contains("<form method=\"post\" action=\"Test.aspx\" id=\"form1\">", html);
        Assert.Contains("<div id=\"divMainContainer\">", html);
    }
}
