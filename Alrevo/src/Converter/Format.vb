Namespace Converter

''' <summary>
''' The conversions of the import library's Format, under the name this program calls them by.
''' </summary>
Public Class Format
    Inherits Global.ImportScubase.Converter.Format
End Class

End Namespace
