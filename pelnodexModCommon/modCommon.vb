Public Module modCommon
    Public Structure SuRec
        Public x As Object
    End Structure
    Public Structure KwaSuRec
        Public x As Object
    End Structure
End Module
Public Class HerbsRxModel
End Class
