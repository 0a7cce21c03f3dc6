Namespace Converter

Public Class SQL

    ''' <summary>
    ''' Doubles single quotes, so the value can stand inside a quoted SQL literal; Nothing gives "".
    ''' </summary>
    Public Shared Function ToSQLString(ByVal Value As String) As String
        Return Format.ToNormalString(Value).Replace("'", "''")
    End Function

End Class

End Namespace
