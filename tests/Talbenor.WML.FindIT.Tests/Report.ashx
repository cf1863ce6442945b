<%@ WebHandler Language="C#" Class="Report" %>
// Test data, put in the test's copy of the site: GetResultsPdf behind its licence check. The report of the
// search posted (as JSON), made by ConstraintService's own GeneratePdf and sent as GetResultsPdf sends it.
using System.IO;
using System.Reflection;
using System.Web;
using Newtonsoft.Json;
using Talbenor.WML.FindIT.ConstraintServiceDefinition;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;

public class Report : IHttpHandler
{
    public bool IsReusable => false;

    public void ProcessRequest(HttpContext context)
    {
        var results = JsonConvert.DeserializeObject<ConstraintSearchResults>(new StreamReader(context.Request.InputStream).ReadToEnd());
        MethodInfo generatePdf = typeof(ConstraintService).GetMethod("GeneratePdf", BindingFlags.Instance | BindingFlags.NonPublic);
        byte[] bytes = (byte[])generatePdf.Invoke(new ConstraintService(), new object[] { results, "Constraints" });

        HttpResponse httpResponse = context.Response;
        httpResponse.Clear();
        httpResponse.ContentType = "application/pdf";
        httpResponse.BinaryWrite(bytes);
        httpResponse.Flush();
        httpResponse.SuppressContent = true;
        context.ApplicationInstance.CompleteRequest();
    }
}
