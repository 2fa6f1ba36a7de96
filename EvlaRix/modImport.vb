' Lets a Revit family load go ahead when the document already contains that family.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

Module modImport

    Class continueloadingfamilyclass
        Implements IFamilyLoadOptions

        ''' <summary>
        ''' Returning True continues the load; overwriteParameterValues is never assigned, so it
        ''' keeps the value Revit passed in.
        ''' </summary>
        Friend Overloads Function OnFamilyFound(ByVal familyInUse As Boolean, ByRef overwriteParameterValues As Boolean) As Boolean _
            Implements IFamilyLoadOptions.OnFamilyFound
            Return True
        End Function

        ''' <summary>
        ''' Shared families also continue loading, with source and overwriteParameterValues left
        ''' unassigned.
        ''' </summary>
        Friend Overloads Function OnSharedFamilyFound(ByVal sharedFamily As Family, ByVal familyInUse As Boolean, ByRef source As FamilySource, ByRef overwriteParameterValues As Boolean) As Boolean _
            Implements IFamilyLoadOptions.OnSharedFamilyFound
            Return True
        End Function

    End Class

End Module
