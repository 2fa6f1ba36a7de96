Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports EvlaRix

''' <summary>
''' The add-in's start and the licence rules it rests on. The stand-in licence client refuses every
''' request, so each command ends at the licence message, which the test closes itself.
''' </summary>
Public Class LicenceTests

    <Fact>
    Public Sub ACommandIsRefusedAfterStandaloneEachServerOfLMHostAndABroadcast()
        ' LMHost.ini is written beside the assembly that holds Class1, because Execute sets
        ' ExecutableFilePath to that same folder before the licence check runs.
        Dim folder = IO.Path.GetDirectoryName(GetType(Class1).Assembly.Location)
        Dim hosts = IO.Path.Combine(folder, "LMHost.ini")
        Dim log = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "LormeRo", "ZENLELIX_SentinelLM.log")
        ' These three lines must lead to exactly four requests: one standalone, then network
        ' requests whose log text names first-server, then second-server, then a broadcast.
        IO.File.WriteAllLines(hosts, {"first-server", "", "  second-server  "})
        ' The old text is written only if the log folder exists, and the test later asserts it is
        ' gone, so a start must replace the log rather than add to it.
        If IO.Directory.Exists(IO.Path.GetDirectoryName(log)) Then IO.File.WriteAllText(log, "an earlier start")

        ' The message box runs its own loop on this thread; the timer closes it from there.
        Dim shown As Boolean
        ' A Windows.Forms.Timer ticks through the message loop that the modal box pumps on this
        ' thread, so it can close the box while Execute is still waiting.
        Dim closer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    ' The forms are copied with ToList because closing a form
                                    ' changes OpenForms while it is being enumerated.
                                    For Each box As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
                                        shown = True
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
        Dim result As Result
        Try
            result = New Class1().Execute(New ExternalCommandData(), "", New ElementSet())
        Finally
            ' LMHost.ini is deleted even if Execute throws, so no later test reads these hosts.
            closer.Dispose()
            IO.File.Delete(hosts)
        End Try

        Assert.Equal(Result.Failed, result)
        Assert.True(shown)
        Assert.Equal(10, LMLicense.ErrorNum)
        Assert.False(KeyFound)
        ' A handle of 0 fits the Failed result, since the test at 545 shows that a nonzero handle
        ' clears LicenseError.
        Assert.Equal(0, LMHandle)
        Dim attempts = IO.File.ReadAllLines(log).Where(Function(l) l.Contains("LSRequest")).ToArray()
        Assert.Equal(4, attempts.Length)
        Assert.EndsWith("Standalone", attempts(0))
        Assert.All(attempts.Skip(1), Sub(a) Assert.EndsWith("Network", a))
        Dim text = IO.File.ReadAllText(log)
        Assert.DoesNotContain("an earlier start", text)
        Assert.True(text.IndexOf("this machine") < text.IndexOf("first-server") AndAlso text.IndexOf("first-server") < text.IndexOf("second-server") AndAlso text.IndexOf("second-server") < text.IndexOf("broadcast"), text)
    End Sub

    <Fact>
    Public Sub AGrantedHandleShowsNoLicenceError()
        LMHandle = 1
        Try
            Assert.False(LicenseError())
        Finally
            ' LMHandle is shared state, so it is put back to 0 for the other tests.
            LMHandle = 0
        End Try
    End Sub

    <Fact>
    Public Sub FamilyLoadOptionsContinueLoadingAtBothPrompts()
        Dim options As IFamilyLoadOptions = New modImport.continueloadingfamilyclass()
        Dim overwrite As Boolean
        Dim source As FamilySource

        Assert.True(options.OnFamilyFound(True, overwrite))
        Assert.True(options.OnSharedFamilyFound(Nothing, True, source, overwrite))
    End Sub

    <Theory>
    <InlineData(True, NormalLicense, "Standalone")>
    <InlineData(True, TrialLicense, "Trial Standalone")>
    <InlineData(True, CommuterLicense, "Commuter")>
    <InlineData(False, NormalLicense, "Network")>
    <InlineData(False, TrialLicense, "Trial Network")>
    Public Sub GrantedLicenceIsNamedByItsKind(standalone As Boolean, kind As Short, expected As String)
        ' For example, False with TrialLicense gives "Trial Network", and a commuter licence is
        ' checked only as standalone.
        LMLicense.StandaloneLicense = standalone
        LMLicense.TypeOfLicense = kind

        GetTypeOfLicense()

        Assert.Equal(expected, TypeOfLicense)
    End Sub

End Class
