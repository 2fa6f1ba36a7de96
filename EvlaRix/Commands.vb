Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' The start that the four commands of the manifest share: the licence check, run from the folder
''' of EvlaRix.dll. Failed when LicenseError has shown why; a granted licence is released again.
''' </summary>
Public MustInherit Class LicensedCommand
    Implements IExternalCommand

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        ExecutableFilePath = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location) & IO.Path.DirectorySeparatorChar
        MainLM()
        If LicenseError() Then Return Result.Failed
        ReleaseLicense()
        Return Result.Succeeded
    End Function

End Class

''' <summary>Export to Create New ETABS SAFE or SAP2000 Model...</summary>
<Transaction(TransactionMode.Manual)>
Public Class Class1
    Inherits LicensedCommand
End Class

''' <summary>Export to Update Existing ETABS SAFE or SAP2000 Model...</summary>
<Transaction(TransactionMode.Manual)>
Public Class Class5
    Inherits LicensedCommand
End Class

''' <summary>Import to Create New Revit Project from ETABS SAFE or SAP2000...</summary>
<Transaction(TransactionMode.Manual)>
Public Class clsZENLELIXNewModel
    Inherits LicensedCommand
End Class

''' <summary>Import to Update Existing Revit Project from ETABS SAFE or SAP2000...</summary>
<Transaction(TransactionMode.Manual)>
Public Class Class2
    Inherits LicensedCommand
End Class
