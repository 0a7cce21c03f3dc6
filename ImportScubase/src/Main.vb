Imports System.Security.Principal

Module Main

    Public Enum FTyp
        Zahl
    End Enum

    ''' <summary>
    ''' A database value made safe for parsing: as a number (FTyp.Zahl), a null or non-numeric
    ''' value gives "0"; otherwise the value's text.
    ''' </summary>
    Public Function NullCheck(ByVal Value As Object, ByVal Typ As FTyp) As String
        If Typ = FTyp.Zahl AndAlso (Converter.Format.IsNull(Value) OrElse Not IsNumeric(Value)) Then
            Return "0"
        End If
        Return Converter.Format.ToNormalString(Value)
    End Function

    ''' <summary>
    ''' Whether the program runs with administrator rights.
    ''' </summary>
    Public Function HasAdminRights() As Boolean
        Return New WindowsPrincipal(WindowsIdentity.GetCurrent).IsInRole(WindowsBuiltInRole.Administrator)
    End Function

End Module
