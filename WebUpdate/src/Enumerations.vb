Imports System.ComponentModel

''' <summary>
''' Ergebniss einer Updatesuche
''' </summary>
Public Enum UpdateSearchResult
    No
    Yes
    ''' <summary>
    ''' Brackets are needed because Error is a reserved word in Visual Basic.
    ''' </summary>
    [Error]
End Enum


''' <summary>
''' Der Status der Version.
''' </summary>
<Serializable, Description("Gibt den Status der Releaseversion an.")> _
Public Enum ReleaseState
    Released
    Suspended
    WorkInProgress
End Enum
