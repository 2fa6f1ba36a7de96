Partial Module modImport

    ''' <summary>
    ''' Reloads already present families without asking the user.
    ''' </summary>
    Friend Class continueloadingfamilyclass
        Implements Autodesk.Revit.DB.IFamilyLoadOptions
        ''' <summary>
        ''' True continues loading a family already in the document; overwriteParameterValues is
        ''' left as passed.
        ''' </summary>
        Friend Function OnFamilyFound(familyInUse As Boolean, ByRef overwriteParameterValues As Boolean) As Boolean Implements Autodesk.Revit.DB.IFamilyLoadOptions.OnFamilyFound
            Return True
        End Function
        ''' <summary>
        ''' Shared nested families also reload; source stays unchanged.
        ''' </summary>
        Friend Function OnSharedFamilyFound(sharedFamily As Autodesk.Revit.DB.Family, familyInUse As Boolean, ByRef source As Autodesk.Revit.DB.FamilySource, ByRef overwriteParameterValues As Boolean) As Boolean Implements Autodesk.Revit.DB.IFamilyLoadOptions.OnSharedFamilyFound
            Return True
        End Function
    End Class

End Module
