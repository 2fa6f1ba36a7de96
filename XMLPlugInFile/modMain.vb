' Builds an install folder from the command-line arguments, or from the executable's own folder,
' and writes an XML add-in manifest into a fixed subfolder of the all-users application data
' folder. The manifest registers four command entries, all pointing at the same DLL in that
' install folder. WriteXMLFile first calls DirectoryExists to make sure the target folder exists,
' then writes the whole file. It reports back through a Boolean and a message passed by reference
' into the module-level errormsg, which Main prints in red on failure.
Imports System.IO

Module modMain

    ''' <summary>
    ''' Set only by WriteXMLFile through its ByRef parameter, and left unset on success.
    ''' </summary>
    Private errormsg As String

    Sub Main(args As String())
        Dim initialpath As String = ""

        ' UBound of an empty array is -1, so this branch runs only when at least one argument was
        ' given.
        If UBound(args) >= 0 Then
            ' Rejoins arguments with single spaces, so a path the shell split at spaces comes back
            ' whole: "C:\Program" and "Files\App" become "C:\Program Files\App". Trim below
            ' removes the leading space left by the first join.
            For i = 0 To UBound(args)
                initialpath = initialpath & " " & args(i)
            Next
            initialpath = Trim(initialpath)

            ' The trailing backslash is dropped because the manifest appends
            ' "\EvlaRix.dll". A one-character path is left as it is.
            If Len(initialpath) > 1 Then
                If Right(initialpath, 1) = "\" Then
                    initialpath = Mid(initialpath, 1, Len(initialpath) - 1)
                End If
            End If

        Else
            ' With no arguments, the manifest points at the folder this executable runs from.
            initialpath = My.Application.Info.DirectoryPath
        End If

        Console.Title = "EvlaRix --- Adding XML plugin file"
        Console.WriteLine("***** START *****")
        Console.WriteLine(" >> Writing XML file...")

        ' Because errormsg is passed ByRef, the message set inside WriteXMLFile is visible here
        ' for the failure branch.
        If WriteXMLFile(initialpath, errormsg) Then
            Console.WriteLine(" >> Done!   ")
            Console.ResetColor()
            Console.WriteLine("***** END   *****")
        Else
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(" >> Failed!   ")
            Console.WriteLine(" >>" & errormsg)
            Console.Beep()
            Console.ResetColor()
            Console.WriteLine("***** END   *****")
            ' Only the failure path waits for a key, so the error stays on screen until a key is
            ' pressed.
            Console.ReadKey()
        End If

    End Sub

    ''' <summary>
    ''' Returns True only after every line is written and the stream closed. Any exception is
    ''' caught, its message is copied to errormsg, and False is returned.
    ''' </summary>
    Private Function WriteXMLFile(ByVal installationpath As String, ByRef errormsg As String) As Boolean
        Dim SW As StreamWriter

        Try
            Dim allUserAplicationData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

            ' DirectoryExists checks, and may create, the add-ins subfolder under this root rather
            ' than the root itself. The file path is then built from the same root.
            If DirectoryExists(allUserAplicationData) Then
                allUserAplicationData = allUserAplicationData & "\Autodesk\Revit\Addins\2018\ZenleLixXRevit.addin"

                ' Passing False overwrites any existing manifest instead of appending to it, and
                ' UnicodeEncoding writes the text as UTF-16.
                SW = New StreamWriter(Trim(allUserAplicationData), False, New System.Text.UnicodeEncoding)

                Console.WriteLine(" >>   " & allUserAplicationData)

                SW.WriteLine("<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & " standalone=" & Chr(34) & "no" & Chr(34) & "?>")
                SW.WriteLine("<RevitAddIns>")
                SW.WriteLine("  <AddIn Type=" & Chr(34) & "Command" & Chr(34) & ">")
                ' The DLL path is installationpath plus "\EvlaRix.dll", which is why Main strips a
                ' trailing backslash: "C:\App\" yields "C:\App\EvlaRix.dll".
                SW.WriteLine("  <Assembly>" & installationpath & "\EvlaRix.dll</Assembly>")
                ' Each entry pairs its own GUID with the class in the DLL that runs the command.
                ' The four entries differ in these, in their Text, and in VisibilityMode, which
                ' only this first entry sets.
                SW.WriteLine("  <AddInId>CB874490-D764-4B85-8A5F-D5C5B9D1107A</AddInId>")
                SW.WriteLine("  <FullClassName>EvlaRix.Class1</FullClassName>")
                SW.WriteLine("  <Text>Export to Create New ETABS SAFE or SAP2000 Model...</Text>")
                SW.WriteLine("  <VisibilityMode>AlwaysVisible</VisibilityMode>")
                SW.WriteLine("  <LanguageType>Unknown</LanguageType>")
                SW.WriteLine("  <VendorId>CSIX</VendorId>")
                SW.WriteLine("  <VendorDescription>Northwind Engineering Ltd, www.vendor.example</VendorDescription>")
                SW.WriteLine("</AddIn>")
                SW.WriteLine("<AddIn Type=" & Chr(34) & "Command" & Chr(34) & ">")
                SW.WriteLine("  <Assembly>" & installationpath & "\EvlaRix.dll</Assembly>")
                SW.WriteLine("  <AddInId>C3BC807D-0BEA-4971-B69B-B49796120995</AddInId>")
                SW.WriteLine("  <FullClassName>EvlaRix.Class5</FullClassName>")
                SW.WriteLine("  <Text>Export to Update Existing ETABS SAFE or SAP2000 Model...</Text>")
                SW.WriteLine("  <LanguageType>Unknown</LanguageType>")
                SW.WriteLine("  <VendorId>CSIX</VendorId>")
                SW.WriteLine("  <VendorDescription>Northwind Engineering Ltd, www.vendor.example</VendorDescription>")
                SW.WriteLine("</AddIn>")

                SW.WriteLine("  <AddIn Type=" & Chr(34) & "Command" & Chr(34) & ">")
                SW.WriteLine("  <Assembly>" & installationpath & "\EvlaRix.dll</Assembly>")
                SW.WriteLine("  <AddInId>89F7AB6D-05AB-4b3e-97BD-6BB96030E96D</AddInId>")
                SW.WriteLine("  <FullClassName>EvlaRix.clsZENLELIXNewModel</FullClassName>")
                SW.WriteLine("  <Text>Import to Create New Revit Project from ETABS SAFE or SAP2000...</Text>")
                SW.WriteLine("  <LanguageType>Unknown</LanguageType>")
                SW.WriteLine("  <VendorId>CSIX</VendorId>")
                SW.WriteLine("  <VendorDescription>Northwind Engineering Ltd, www.vendor.example</VendorDescription>")
                SW.WriteLine("</AddIn>")
                SW.WriteLine("<AddIn Type=" & Chr(34) & "Command" & Chr(34) & ">")
                SW.WriteLine("  <Assembly>" & installationpath & "\EvlaRix.dll</Assembly>")
                SW.WriteLine("  <AddInId>ECC8D01F-5175-4b9e-85BB-F7290E639050</AddInId>")
                SW.WriteLine("  <FullClassName>EvlaRix.Class2</FullClassName>")
                SW.WriteLine("  <Text>Import to Update Existing Revit Project from ETABS SAFE or SAP2000...</Text>")
                SW.WriteLine("  <LanguageType>Unknown</LanguageType>")
                SW.WriteLine("  <VendorId>CSIX</VendorId>")
                SW.WriteLine("  <VendorDescription>Northwind Engineering Ltd, www.vendor.example</VendorDescription>")
                SW.WriteLine("</AddIn>")
                SW.WriteLine("</RevitAddIns>")
                ' Close flushes the buffered text to disk, and the success result is set only
                ' after it.
                SW.Close()

                WriteXMLFile = True

            Else
                errormsg = "Unable to find and create directory '" & Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Autodesk\Revit\Addins\2018'."
                WriteXMLFile = False

            End If

        Catch ex As Exception
            errormsg = ex.Message
            WriteXMLFile = False
        End Try

    End Function

    ''' <summary>
    ''' Returns True if the folder already exists; otherwise it calls CreateDirectory, which also
    ''' creates any missing parent folders. If CreateDirectory throws, the exception reaches the
    ''' Catch in WriteXMLFile.
    ''' </summary>
    Private Function DirectoryExists(ByVal applicationDataPath As String) As Boolean
        If Directory.Exists(applicationDataPath & "\Autodesk\Revit\Addins\2018") Then
            DirectoryExists = True
        ElseIf Directory.CreateDirectory(applicationDataPath & "\Autodesk\Revit\Addins\2018").Exists Then
            DirectoryExists = True
        Else
            DirectoryExists = False
        End If
    End Function
End Module
