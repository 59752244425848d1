/*
 * Plain settable property bag of string settings plus one boolean flag, with no logic or
 * validation of its own.
 */
namespace BraviVan.API;

public class ApiConfiguration
{
    public string UriData { get; set; }
    public string UriWorkerHub { get; set; }
    public string UriManual { get; set; }
    public string UriPortal { get; set; }
    public string Scope { get; set; }
    public string CheckSeconds { get; set; }
    public string ApplicationName { get; set; }
    public string ClientApp { get; set; }
    public bool ShowVersionInfo { get; set; }
}
