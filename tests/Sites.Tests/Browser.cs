/*
 * Test helper that sends GET, form and multipart requests to a site on the local machine and keeps
 * each response's body, final path and status for assertions. It also reads a form's anti-forgery
 * token, makes unique names, and queries the site's database directly.
 */
using System.Net;
using System.Text.RegularExpressions;
using Npgsql;

namespace Sites.Tests;

// One visitor of a site: keeps its cookies and follows redirects, as a browser does.
public class Browser
{
    public static readonly string Root = System.IO.Path.GetFullPath(System.IO.Path.Combine(AppContext.BaseDirectory, "../../../../.."));
    private readonly HttpClient client;

    public Browser(int port)
    {
        client = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() })
        {
            BaseAddress = new Uri($"http://127.0.0.1:{port}"),
            Timeout = TimeSpan.FromSeconds(120),
        };
    }

    public string Page { get; private set; }
    public string Path { get; private set; }

    public string Get(string path) => Send(new HttpRequestMessage(HttpMethod.Get, path));

    public string Post(string path, params (string Name, string Value)[] fields) =>
        Send(new HttpRequestMessage(HttpMethod.Post, path)
        {
            Content = new FormUrlEncodedContent(fields.Select(f => new KeyValuePair<string, string>(f.Name, f.Value))),
        });

    // A multipart form as a browser sends it: the file field is sent empty when no file is chosen.
    public string PostFile(string path, string fileField, string fileName, byte[] file, params (string Name, string Value)[] fields)
    {
        var content = new MultipartFormDataContent();
        foreach (var f in fields) content.Add(new StringContent(f.Value), f.Name);
        var part = new ByteArrayContent(file ?? Array.Empty<byte>());
        part.Headers.ContentType = new System.Net.Http.Headers.MediaTypeHeaderValue("application/octet-stream");
        part.Headers.ContentDisposition = new System.Net.Http.Headers.ContentDispositionHeaderValue("form-data")
        {
            Name = "\"" + fileField + "\"",
            FileName = "\"" + fileName + "\"",
        };
        content.Add(part);
        return Send(new HttpRequestMessage(HttpMethod.Post, path) { Content = content });
    }

    private string Send(HttpRequestMessage request)
    {
        // HttpClient follows redirects, so RequestMessage is the last request sent and Path is
        // where the redirects ended.
        var response = client.Send(request);
        Page = response.Content.ReadAsStringAsync().Result;
        Path = response.RequestMessage.RequestUri.AbsolutePath;
        Status = (int)response.StatusCode;
        // Any 5xx throws with the text after exceptionMessage"> in the error page, or with nothing
        // after the path when that text is absent; 4xx does not throw, so tests read Status.
        if (Status >= 500) throw new HttpRequestException(Path + ": " + Regex.Match(Page, "exceptionMessage\">([^<]*)").Groups[1].Value);
        return Page;
    }

    public int Status { get; private set; }

    // The anti-forgery token of the page's form.
    public string Token => Regex.Match(Page, "name=\"__RequestVerificationToken\"[^>]*value=\"([^\"]+)\"").Groups[1].Value;

    /// <summary>
    /// Example: Unique("user") gives user followed by the first 8 of the GUID's 32 hex digits, such
    /// as user3f2a9c1b.
    /// </summary>
    public static string Unique(string prefix) => prefix + Guid.NewGuid().ToString("N").Substring(0, 8);

    /// <summary>
    /// Opens a new local connection per call and passes values as unnamed positional parameters
    /// ($1, $2 in sql); it returns the first column of the first row, with no row or SQL NULL both
    /// coming back as null.
    /// </summary>
    public static object Scalar(string database, string sql, params object[] values)
    {
        using var connection = new NpgsqlConnection($"Host=127.0.0.1;Database={database};Username=web;Password=web");
        connection.Open();
        using var command = new NpgsqlCommand(sql, connection);
        foreach (var v in values) command.Parameters.Add(new NpgsqlParameter { Value = v });
        var value = command.ExecuteScalar();
        return value is DBNull ? null : value;
    }
}
