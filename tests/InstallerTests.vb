''' <summary>
''' XMLPlugInFile run as its user runs it, under mono. The tests write the one shared manifest, so
''' they stay in one class, which xunit runs in sequence, and the add-ins folder is put back after each.
''' </summary>
Public Class InstallerTests
    Implements IDisposable

    Private ReadOnly Folders As String() = {"Autodesk", "Revit", "Addins", "2018"}
    Private ReadOnly Common As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    Private ReadOnly Manifest As String = IO.Path.Combine(Level(4), "ZenleLixXRevit.addin")
    Private ReadOnly Existed As Boolean() = Enumerable.Range(1, 4).Select(Function(n) IO.Directory.Exists(Level(n))).ToArray()
    Private ReadOnly OldManifest As Byte() = If(IO.File.Exists(Manifest), IO.File.ReadAllBytes(Manifest), Nothing)

    Public Sub Dispose() Implements IDisposable.Dispose
        If IO.Directory.Exists(Manifest) Then IO.Directory.Delete(Manifest)
        If OldManifest IsNot Nothing Then
            IO.File.WriteAllBytes(Manifest, OldManifest)
        ElseIf IO.File.Exists(Manifest) Then
            IO.File.Delete(Manifest)
        End If
        For n = 4 To 1 Step -1
            If Not Existed(n - 1) AndAlso IO.Directory.Exists(Level(n)) Then IO.Directory.Delete(Level(n))
        Next
    End Sub

    ''' <summary>The add-ins path down to its nth folder.</summary>
    Private Function Level(n As Integer) As String
        Return IO.Path.Combine(Common, IO.Path.Combine(Folders.Take(n).ToArray()))
    End Function

    Private Shared Function RunInstaller(key As String, ParamArray args As String()) As String
        Dim start As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XMLPlugInFile.exe") & """ " & String.Join(" ", args)) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using run = Process.Start(start)
            run.StandardInput.Write(key)
            run.StandardInput.Close()
            Dim output = run.StandardOutput.ReadToEnd()
            Assert.True(run.WaitForExit(60000), output)
            Return output
        End Using
    End Function

    <Fact>
    Public Sub WritesTheFourCommandsForTheFolderGivenInTwoArguments()
        ' The shell splits an unquoted folder with a space into two arguments; mono reads the
        ' command line as a shell does, so the final backslash is doubled.
        Dim install = IO.Path.Combine(IO.Path.GetTempPath(), "Install")
        Dim output = RunInstaller("", install, "Folder\\")

        Assert.Contains("Done!", output)
        Dim addins = XDocument.Parse(IO.File.ReadAllText(Manifest)).Root.Elements("AddIn").ToList()
        Assert.Equal(4, addins.Count)
        Assert.All(addins, Sub(a) Assert.Equal(install & " Folder\EvlaRix.dll", a.Element("Assembly").Value))
        Assert.Equal(4, addins.Select(Function(a) a.Element("AddInId").Value.ToUpperInvariant()).Distinct().Count())
        Assert.Equal({"EvlaRix.Class1", "EvlaRix.Class5", "EvlaRix.clsZENLELIXNewModel", "EvlaRix.Class2"}, addins.Select(Function(a) a.Element("FullClassName").Value))
    End Sub

    <Fact>
    Public Sub WithoutArgumentsNamesTheInstallersOwnFolder()
        RunInstaller("")

        Dim assembly = XDocument.Parse(IO.File.ReadAllText(Manifest)).Root.Element("AddIn").Element("Assembly").Value
        Assert.Equal(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "\EvlaRix.dll", assembly)
    End Sub

    <Fact>
    Public Sub ReportsFailedWithTheReasonAndEndsAfterAKey()
        IO.Directory.CreateDirectory(Manifest)

        Dim output = RunInstaller("x", IO.Path.GetTempPath())

        Assert.Contains(" >> Failed!", output)
        Assert.Contains("ZenleLixXRevit.addin", output.Substring(output.IndexOf("Failed!")))
        Assert.DoesNotContain("Done!", output)
    End Sub

End Class
