' A plain stand-in for the Revit 2018 API, which Revit itself supplies to an add-in. It holds only
' the types that EvlaRix and the host example use, and does none of Revit's work.

Namespace DB

    ''' <summary>A family loaded in a document.</summary>
    Public Class Family
    End Class

    ''' <summary>Where the values of a shared family's parameters are taken from.</summary>
    Public Enum FamilySource
        Family
        Project
    End Enum

    ''' <summary>Answers Revit's prompts when a family being loaded already exists.</summary>
    Public Interface IFamilyLoadOptions
        Function OnFamilyFound(familyInUse As Boolean, ByRef overwriteParameterValues As Boolean) As Boolean
        Function OnSharedFamilyFound(sharedFamily As Family, familyInUse As Boolean, ByRef source As FamilySource, ByRef overwriteParameterValues As Boolean) As Boolean
    End Interface

    ''' <summary>The elements that a failed command hands back for highlighting.</summary>
    Public Class ElementSet
    End Class

End Namespace

Namespace UI

    ''' <summary>What a command is handed when its button is clicked.</summary>
    Public Class ExternalCommandData
    End Class

    Public Enum Result
        Failed = -1
        Succeeded = 0
    End Enum

    ''' <summary>A command that an add-in manifest names by its FullClassName.</summary>
    Public Interface IExternalCommand
        Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As DB.ElementSet) As Result
    End Interface

End Namespace

Namespace Attributes

    Public Enum TransactionMode
        Manual = 1
    End Enum

    ''' <summary>How Revit opens transactions around a command.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class TransactionAttribute
        Inherits Attribute

        Public Sub New(mode As TransactionMode)
            Me.Mode = mode
        End Sub

        Public ReadOnly Property Mode As TransactionMode
    End Class

End Namespace
