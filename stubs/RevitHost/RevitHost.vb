' A host example that stands in for Revit 2018 as far as starting an add-in command: it reads the
' .addin manifests in Revit 2018's add-ins folder, loads the Assembly that each names, and runs the
' command whose Text or FullClassName is given on the command line, as a click on its button would.
' It prints the Result. It is no part of Revit and does none of Revit's other work.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Module modHost

    Function Main(args As String()) As Integer
        Dim wanted As String = String.Join(" ", args)
        Dim addins As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Autodesk", "Revit", "Addins", "2018")
        If IO.Directory.Exists(addins) Then
            For Each manifest In IO.Directory.GetFiles(addins, "*.addin")
                For Each addin In XDocument.Parse(IO.File.ReadAllText(manifest)).Root.Elements("AddIn")
                    If addin.Element("Text")?.Value = wanted OrElse addin.Element("FullClassName").Value = wanted Then
                        Dim dll = addin.Element("Assembly").Value.Replace("\"c, IO.Path.DirectorySeparatorChar)
                        Dim command = CType(Reflection.Assembly.LoadFrom(dll).CreateInstance(addin.Element("FullClassName").Value), IExternalCommand)
                        Dim message As String = ""
                        Dim result = command.Execute(New ExternalCommandData(), message, New ElementSet())
                        Console.WriteLine(result.ToString() & If(message = "", "", ": " & message))
                        Return If(result = Result.Succeeded, 0, 1)
                    End If
                Next
            Next
        End If
        Console.WriteLine("No command """ & wanted & """ in " & addins)
        Return 2
    End Function

End Module
