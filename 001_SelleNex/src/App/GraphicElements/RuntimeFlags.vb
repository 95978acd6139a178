Namespace App.GraphicElements
''' <summary>
''' Stand-in for the product's runtime flags. gv_AddinInUse tells whether the plug-in was loaded
''' as an add-in; nothing in this source sets it, so it stays False.
''' </summary>
Public Module RuntimeFlags

    Public gv_AddinInUse As Boolean

    ''' <summary>
    ''' A window's rectangle in screen coordinates, laid out as GetWindowRect fills it.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Structure Rect
        Public Left As Int32
        Public Top As Int32
        Public Right As Int32
        Public Bottom As Int32
    End Structure

End Module
End Namespace
