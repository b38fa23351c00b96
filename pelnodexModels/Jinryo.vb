' Rows of the per-site treatment databases (jinryo<Saup>, hjinryo<Saup>), mapped like the Cs2002
' rows.
Namespace Jinryo

    ' A row of a monthly jr table (jrYYYYMM).
    Public Class Jr
        Public Property Ymd As String
        Public Property Chojae As String
    End Class

End Namespace
