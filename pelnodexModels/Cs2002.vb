' Rows of the base database (cs2002) filled by modCommon.DpQuery/DpQueryFirst through Dapper. The
' queries select the table's own column names (bs_gubun, ch_startymd, ...); DpQuery maps a column
' with its table prefix onto the property of the rest of its name (bs_gubun fills Gubun).
Namespace Cs2002

    ' gonghyuCheck only tests whether a gh row exists.
    Public Class Gh
    End Class

    Public Class Bh
        Public Property Jongbl As String
    End Class

    Public Class Br
        Public Property Mcode As String
        Public Property Toyak As String
        Public Property Etc2 As String
    End Class

    Public Class Jk
        Public Property Bogu As String
        Public Property Jbgu As String
        Public Property Sjgu As String
    End Class

    Public Class Bs
        Public Property Gubun As String
        Public Property Yewe As String
        Public Property Yscode As String
        Public Property Etc1 As String
        Public Property Etc3 As String
        Public Property [Type] As String
    End Class

    ' Table ich; its columns carry the prefix ch_.
    Public Class Ich
        Public Property StartYmd As String
        Public Property EndYmd As String
        Public Property Yuhyung As String
        Public Property Etc4 As String
    End Class

    Public Class Bsh
        Public Property Ymd As String
        Public Property Etc1 As String
    End Class

    Public Class Basejumsu
        Public Property Jumsu As Double
    End Class

    Public Class LabSite
        Public Property Grade1 As String
        Public Property Grade2 As String
        Public Property Grade3 As String
    End Class

    Public Class MediList
        Public Property Ymd As String
        Public Property Bunryu As String
        Public Property Sungbun As String
    End Class

    Public Class Sk
        Public Property Kormyung As String
        Public Property Engmyung As String
    End Class

    Public Class Doctor
        Public Property Jinryogye As String
        Public Property Kwamok As String
        Public Property Saup As String
        Public Property Myung As String
    End Class

End Namespace
