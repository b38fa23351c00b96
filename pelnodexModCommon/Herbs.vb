' Herbal prescriptions of the Oriental-medicine herbs programme. A prescription (herbsrx, with its
' ingredient lines in herbsrxl) sits in the per-site Oriental database and belongs to one order row
' of the month's jy table; the reader of those rows loads it into jyRecord.obj. The queries alias
' each column to the property it fills.

Public Class HerbsRxModel
    Public Property Code As String
    Public Property Gu As String
    Public Property Gubun As String
    Public Property Sim As String
    Public Property Chongto As Integer
    Public Property Etc1 As String
    Public Property Pub_code As String
    Public Property Pub_yoyangkiho As String
    Public Property Pr_doctype As String
    Public Property Pr_meonheo As String
    Public Property Rxls As List(Of HerbsRxlModel) = New List(Of HerbsRxlModel)
End Class

' One ingredient line of a prescription.
Public Class HerbsRxlModel
    Public Property Amount As Double
    Public Property Danga As Double
    Public Property Gagam As String
End Class

Public Class HerbsRoomModel
    Public Property Num As String
End Class

Public Class HerbsRoomRepository
    ' The room registered for a kind and code in cs2002.herbsroom; Nothing when none is.
    Public Shared Function GetModel(kind As String, code As String) As HerbsRoomModel
        Return DpQueryFirst(Of HerbsRoomModel)(myCon,
            " SELECT room_num AS Num FROM herbsroom WHERE room_kind = @kind AND room_code = @code ",
            New With {kind, code}, "cs2002")
    End Function
End Class

Public Class HerbsPresRepository
    ' The price of a prescription code in force on Ymd: the herbspres row with the latest
    ' pres_ymd on or before it. 0 when the code has no price yet.
    Public Shared Function GetDanga(code As String, Ymd As String) As Double
        Return DpQueryFirst(Of Double)(myCon,
            " SELECT pres_danga FROM herbspres WHERE pres_code = @code AND pres_ymd <= @Ymd ORDER BY pres_ymd DESC LIMIT 1 ",
            New With {code, Ymd}, "cs2002")
    End Function
End Class
