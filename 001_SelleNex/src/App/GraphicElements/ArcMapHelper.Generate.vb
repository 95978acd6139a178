Imports ESRI.ArcGIS.Geometry

Namespace App.GraphicElements
''' <summary>
''' The text helpers of the generate wizard.
''' </summary>
Partial Module ArcMapHelper

    ''' <summary>
    ''' The text without its blanks; "" for Nothing.
    ''' </summary>
    Public Function RemoveSpaces(ByVal pText As String) As String
        If pText Is Nothing Then Return String.Empty
        Return pText.Replace(" ", String.Empty)
    End Function

    ''' <summary>
    ''' The decimal separator of the current culture, the one IsNumeric reads.
    ''' </summary>
    Public Function GetDecimalSeparator() As String
        Return Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    End Function

    ''' <summary>
    ''' Key filter of a field name: True discards the key. Letters, digits, "_" and control keys
    ''' are kept.
    ''' </summary>
    Public Function FieldNameKeyPress(ByVal txtBox As TextBox, ByVal keyChr As Char) As Boolean
        Return Not (Char.IsLetterOrDigit(keyChr) OrElse keyChr = "_"c OrElse Char.IsControl(keyChr))
    End Function

    ''' <summary>
    ''' The coordinate-system picker: shows the current system sr and lets the user take the one of
    ''' a projection (.prj) file. Gives the one picked, or Nothing when cancelled. The precision flags
    ''' are the host dialog's and change nothing here.
    ''' </summary>
    Public Function PickSpatialReference(ByVal sr As ISpatialReference, ByVal hasXY As Boolean, ByVal hasZ As Boolean, ByVal hasM As Boolean, ByVal hwnd As Integer) As ISpatialReference
        Using dlg As New OpenFileDialog With {.Title = sr.Name, .Filter = "Projection files (*.prj)|*.prj"}
            If dlg.ShowDialog(Control.FromHandle(New IntPtr(hwnd))) <> DialogResult.OK Then Return Nothing
            Dim pFactory As ISpatialReferenceFactory = New SpatialReferenceEnvironment
            Return pFactory.CreateESRISpatialReferenceFromPRJFile(dlg.FileName)
        End Using
    End Function

End Module
End Namespace
