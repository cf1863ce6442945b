using System.Diagnostics;
using System.IO;
using Xunit;

public class XmlValidatorTests
{
    static readonly string Exe = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(XmlValidatorTests).Assembly.Location), "../XmlValidator/XmlValidator.exe"));

    static string Run(string xml, string exe = null)
    {
        var path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
        if (xml != null) File.WriteAllText(path, xml);
        exe = exe ?? Exe;
        var start = new ProcessStartInfo("mono", $"\"{exe}\" \"{path}\"") { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardInput = true };
        using (var p = Process.Start(start))
        {
            p.StandardInput.Close();
            var output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            return output;
        }
    }

    [Fact]
    public void ValidProjectPrintsItsRows()
    {
        var output = Run("<project><processes><process id='1' name='Intake'><description>first</description></process></processes>" +
                         "<operations><operation id='o1' name='Triage' process_id='1'/></operations>" +
                         "<flowitem2resources><flowitem2resource flowitem_id='f1' resource_id='r1'/></flowitem2resources></project>");
        Assert.Contains("Project XML is VALID", output);
        Assert.Contains("PROCESS Row ID:1 NAME:Intake DESCRIPTION:first", output);
        Assert.Contains("OPERATION Row ID:o1 NAME:Triage PROCESS ID:1", output);
        Assert.Contains("X-REF FLOWITEM:f1", output);
    }

    [Fact]
    public void SchemaBreachesAndMissingFilesAreReported()
    {
        Assert.Contains("Project XML is INVALID", Run("<project><operations><operation id='o1' name='Triage'/></operations></project>"));
        Assert.Contains("Project XML is INVALID", Run("<project><events><event id='e' name='x'><priority>high</priority></event></events></project>"));
        Assert.Contains("There is no file at this path", Run(null));

        // Without Schema.xsd beside the program, nothing is validated.
        var alone = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
        File.Copy(Exe, Path.Combine(alone, "XmlValidator.exe"));
        Assert.Contains("Project XML is INVALID", Run("<project/>", Path.Combine(alone, "XmlValidator.exe")));
    }
}
