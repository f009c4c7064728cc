/*
 * Checks how a subassembly class builds its helper library from the template. Each test runs the
 * program as a child process under mono with a library and a class name, so that it creates the
 * class and calls its four actions. The test then checks the printed lines and the helper file:
 * built on a first run, rebuilt after a newer template, and reused unchanged when there is no
 * template.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

// Each test lays Civil 3D's program (the stand-in), its template and a subassembly in a folder of its
// own and runs the program as Civil 3D would, so that each start is a first use of the class.
public class SubassemblyTests : IDisposable
{
    /// <summary>
    /// xUnit makes a new instance of the class for each test, so each test gets its own unique
    /// folder.
    /// </summary>
    readonly string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        Directory.Delete(folder, true);
    }

    string Lay(string dll)
    {
        Directory.CreateDirectory(folder);
        foreach (string file in new[] { "Civil3D.exe", "ProxyDllTemplate.tpl", dll })
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Path.Combine(folder, file));
        return Path.Combine(folder, "ProxyDllTemplate.tpl");
    }

    string Run(string dll, string className)
    {
        // Two arguments send the program down its subassembly branch, and the working folder makes
        // the relative program and library names resolve inside the test's folder.
        var start = new ProcessStartInfo("mono", "Civil3D.exe " + dll + " " + className)
        {
            WorkingDirectory = folder,
            UseShellExecute = false,
            RedirectStandardOutput = true,
            RedirectStandardError = true,
        };
        using (Process civil = Process.Start(start))
        {
            string output = civil.StandardOutput.ReadToEnd();
            // Standard error is read and dropped, so a failing run shows up only as output unlike
            // what the test expects.
            civil.StandardError.ReadToEnd();
            civil.WaitForExit();
            return output;
        }
    }

    [Theory]
    [InlineData("PASSEIO_COM_BASE.dll", "Subassembly.PASSEIO_COM_BASE", "PASSEIO_COM_BASE", "e35fa9034dd842809bf1cad069039ded")]
    [InlineData("MURO_GABIAO.dll", "Subassembly.MURO_GABIÃO", "MURO_GABIÃO", "1e5cdb2e637a4a188d94778dcc0b2e6b")]
    public void TheFirstRunBuildsTheHelperAndEachActionReachesIt(string dll, string className, string name, string xaml)
    {
        Lay(dll);
        string suffix = " " + xaml + ".xaml 13.3.641.0" + Environment.NewLine;
        Assert.Equal(name + " GetLogicalNames" + suffix + name + " GetInputParameters" + suffix + name + " GetOutputParameters" + suffix + name + " Draw" + suffix,
            Run(dll, className));
        Assert.True(File.Exists(Path.Combine(folder, xaml + "_Proxy.dll")));
    }

    [Fact]
    public void ANewerTemplateIsBuiltAgain()
    {
        string template = Lay("MURO_GABIAO.dll");
        Run("MURO_GABIAO.dll", "Subassembly.MURO_GABIÃO");
        File.WriteAllText(template, File.ReadAllText(template).Replace("\" + action + \"", "\" + action + \" (editado)"));
        // The edit tags each printed action with (editado), and the write time is set a minute
        // ahead so that the template is surely later than the helper from the first run.
        File.SetLastWriteTime(template, DateTime.Now.AddMinutes(1));
        Assert.Contains("MURO_GABIÃO Draw (editado) 1e5cdb2e637a4a188d94778dcc0b2e6b.xaml", Run("MURO_GABIAO.dll", "Subassembly.MURO_GABIÃO"));
    }

    [Theory]
    [InlineData("PASSEIO_COM_BASE.dll", "Subassembly.PASSEIO_COM_BASE", "e35fa9034dd842809bf1cad069039ded")]
    [InlineData("MURO_GABIAO.dll", "Subassembly.MURO_GABIÃO", "1e5cdb2e637a4a188d94778dcc0b2e6b")]
    public void WithTheHelperPresentAndNoTemplateTheHelperIsLoadedAsItIs(string dll, string className, string xaml)
    {
        string template = Lay(dll);
        string helper = Path.Combine(folder, xaml + "_Proxy.dll");
        string first = Run(dll, className);
        Assert.Contains(" Draw ", first);
        // With the template gone, the class must load the helper as it is: the same output and an
        // unchanged write time show it was not rebuilt.
        File.Delete(template);
        DateTime built = File.GetLastWriteTime(helper);
        Assert.Equal(first, Run(dll, className));
        Assert.Equal(built, File.GetLastWriteTime(helper));
    }
}
