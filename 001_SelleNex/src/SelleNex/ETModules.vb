Namespace SelleNex
''' <summary>
''' The plug-in's constants. The product's own captions are not part of this source: each caption
''' here is a plain description of what it names, and each command's unique name is its ProgId.
''' </summary>
Partial Public Module ETModules

#Region "Toolbar commands"
    Public Const gc_commandCat As String = "Plug-in tools"
    Public Const gc_productName As String = "Plug-in"
    Public Const gc_ProductAbout As String = "About the plug-in"
    Public Const gc_aboutName As String = "VelriVan.CYVOVOAbout"
    Public Const gc_ethnicCompositionCheckTitleCmd As String = "Check"
    Public Const gc_checkEthnicComposition As String = "VelriVan101.CYVOVOAlternative"
    Public Const gc_groupMessage As String = "Opens the plug-in's tools"
    Public Const gc_ButtonName As String = "VelriVan.CYVOVOCommand"
    ''' <summary>The COM registry key of a class, from its GUID.</summary>
    Public Const gc_regkeyName As String = "CLSID\{0}"
    Public Const gc_notAvailableDuringEdit As String = "Not available during an edit session."
    Public Const gc_unexpectedError As String = " (unexpected error)"
#End Region

End Module
End Namespace
