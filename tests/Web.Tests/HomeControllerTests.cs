// The web back end over HTTP, as it runs behind nginx; each Visitor keeps its own session cookie.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Web.Script.Serialization;
using Xunit;

public class Visitor
{
    /// <summary>
    /// The cookie container lets the session cookie from the first reply go back with every later
    /// request, so all calls through one Visitor share one server-side session.
    /// </summary>
    readonly HttpClient client = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() })
    {
        // PORT picks the port of the running server; without it the tests expect port 8080 on the
        // local machine.
        BaseAddress = new Uri("http://127.0.0.1:" + (Environment.GetEnvironmentVariable("PORT") ?? "8080"))
    };

    public string Get(string path) => client.GetStringAsync(path).Result;

    /// <summary>
    /// Any status outside 2xx throws, so a failing action fails the test here. JavaScriptSerializer
    /// turns JSON objects into dictionaries, arrays into ArrayList and whole numbers into int. That
    /// is why callers cast Data to ArrayList and compare Total with an int.
    /// </summary>
    public Dictionary<string, object> Post(string action, string form = "")
    {
        var reply = client.PostAsync("/Home/" + action, new StringContent(form, Encoding.UTF8, "application/x-www-form-urlencoded")).Result;
        reply.EnsureSuccessStatusCode();
        return new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(reply.Content.ReadAsStringAsync().Result);
    }

    // The field of each record in a reply's Data, joined by commas.
    public static string Field(Dictionary<string, object> reply, string field) =>
        string.Join(",", ((ArrayList)reply["Data"]).Cast<Dictionary<string, object>>().Select(record => record[field]));
}

public class HomeControllerTests
{
    /// <summary>
    /// xUnit builds a new test class instance for each test, so each test gets a new Visitor and a
    /// fresh session. That is why LongId starts at 1 in every test.
    /// </summary>
    readonly Visitor visitor = new Visitor();

    [Fact]
    public void HomePageShowsTheWelcomeAndTheNumbers()
    {
        var page = visitor.Get("/");
        Assert.Contains("Welcome to ASP.NET MVC!", page);
        var words = new[] { "Zero", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine" };
        for (var i = 0; i < words.Length; i++)
            Assert.Contains($"<option value=\"{i}\">{words[i]}</option>", page);
    }

    [Theory]
    [InlineData("/Home/About", "Your app description page.")]
    [InlineData("/Home/Contact", "Your contact page.")]
    public void PagesShowTheirMessage(string path, string message)
    {
        Assert.Contains(message, visitor.Get(path));
    }

    [Fact]
    public void CreateNumbersTheRecordsAndKeepsThem()
    {
        Assert.Equal("1", Visitor.Field(visitor.Post("_CreateTestModel", "StringProperty=a&IntProperty=1"), "LongId"));
        // IntProperty is left out here, yet the record is still valid and gets the next id.
        var reply = visitor.Post("_CreateTestModel", "StringProperty=b");
        Assert.Equal("2", Visitor.Field(reply, "LongId"));
        Assert.Null(reply["Errors"]);
        Assert.Equal("a,b", Visitor.Field(visitor.Post("_ReadTestModels"), "StringProperty"));
    }

    [Fact]
    public void AnInvalidCreateStoresNothingAndRepliesWithTheErrors()
    {
        var reply = visitor.Post("_CreateTestModel", "StringProperty=a&IntProperty=abc");
        var errors = (Dictionary<string, object>)reply["Errors"];
        // "abc" cannot bind to IntProperty, so the only error key is that field, and its message
        // quotes the posted value.
        Assert.Equal(new[] { "IntProperty" }, errors.Keys);
        Assert.Contains("abc", (string)((ArrayList)((Dictionary<string, object>)errors["IntProperty"])["errors"])[0]);
        // A Total of 0 shows the invalid record was not stored.
        Assert.Equal(0, visitor.Post("_ReadTestModels")["Total"]);
    }

    [Fact]
    public void UpdateChangesOnlyTheNumbersAndOnlyOfAStoredId()
    {
        visitor.Post("_CreateTestModel", "StringProperty=a&IntProperty=1&LongProperty=2");
        var reply = visitor.Post("_UpdateTestModel", "LongId=1&StringProperty=z&IntProperty=3&LongProperty=4");
        Assert.Equal("z", Visitor.Field(reply, "StringProperty"));
        var read = visitor.Post("_ReadTestModels");
        // The reply echoes "z", but the stored record keeps "a": only the number fields are
        // written back.
        Assert.Equal("a", Visitor.Field(read, "StringProperty"));
        Assert.Equal("3", Visitor.Field(read, "IntProperty"));
        Assert.Equal("4", Visitor.Field(read, "LongProperty"));
        // Id 2 was never created, so the reply echoes 9 while the stored record keeps 3.
        Assert.Equal("9", Visitor.Field(visitor.Post("_UpdateTestModel", "LongId=2&IntProperty=9"), "IntProperty"));
        Assert.Equal("3", Visitor.Field(visitor.Post("_ReadTestModels"), "IntProperty"));
    }

    [Fact]
    public void ReadFiltersThenSortsThenPagesTheWholeList()
    {
        foreach (var record in new[] { "a&IntProperty=1", "b&IntProperty=5", "c&IntProperty=3", "ab&IntProperty=3" })
            visitor.Post("_CreateTestModel", "StringProperty=" + record);
        // The sort gives b(5), ab(3), c(3), a(1), with ties on 3 ordered by name. Page 2 of size 2
        // is then c,a, and Total counts all 4 records.
        var sorted = visitor.Post("_ReadTestModels", "sort=IntProperty-desc~StringProperty-asc&page=2&pageSize=2");
        Assert.Equal("c,a", Visitor.Field(sorted, "StringProperty"));
        Assert.Equal(4, sorted["Total"]);
        var filtered = visitor.Post("_ReadTestModels", "pageSize=1&sort=LongId-desc&filter=" +
            Uri.EscapeDataString("(StringProperty~contains~'b'~or~IntProperty~lt~2)~and~LongId~neq~2"));
        Assert.Equal("ab", Visitor.Field(filtered, "StringProperty"));
        Assert.Equal(2, filtered["Total"]);
    }

    [Fact]
    public void AnotherVisitorDoesNotSeeTheRecords()
    {
        visitor.Post("_CreateTestModel", "StringProperty=a");
        // The new Visitor has no cookie yet, so it reads an empty session, while the first Visitor
        // still sees its record.
        var other = new Visitor().Post("_ReadTestModels");
        Assert.Equal(0, other["Total"]);
        Assert.Empty((ArrayList)other["Data"]);
        Assert.Equal(1, visitor.Post("_ReadTestModels")["Total"]);
    }
}
