' Adds one claim line for item ZZZ99061 when adR.chkR.ibImMedDayH is positive and the checks pass.
' AddHanbangClaimItem fills a fresh jyR, which is appended to adR.jyR only when the call returns
' True.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate
    Sub autoIbwonJojeAddH(ByRef adR As calculateDateRecord, ByRef Jaboyn As String) '입원초기,입원중기(중간),입원말기
        Dim jcod As String = ""
        Dim kmok As String
        Dim groupKey As String = ""
        Dim Hna As String = ""
        Dim ibsuP As Boolean = True '수가적용시,bounsePrice(), insuprice() 값 계산 안함.
        Dim k2 As Double = 0
        Dim hosubincek As Integer = 0
        Dim syunjaro As String = ""
        Dim jyR As jyRecord
        Dim jsh As Integer

        jyR = New jyRecord()

        ' Zero or negative days leave adR untouched.
        If adR.chkR.ibImMedDayH <= 0 Then
            Exit Sub
        End If

        ' The Then branch is empty, so the item is added only when Weibgu is "1", Jaboyn is not 1,
        ' 3, 4 or 5, and Jr2 is not 1 or 3.
        If Trim(adR.jrR.Weibgu) <> "1" Or Trim(Jaboyn) = "1" Or Trim(Jaboyn) = "3" Or Trim(Jaboyn) = "4" Or Trim(Jaboyn) = "5" _
            Or Trim(adR.jrR.Jr2) = "1" Or Trim(adR.jrR.Jr2) = "3" Then
        Else
            jcod = "000"
            kmok = ""
            kmok = "ZZZ99061"
            k2 = adR.kbysR.KiYs(61)
            If AddHanbangClaimItem(kmok, adR.jrR, jyR, ibsuP, k2, jcod, 0, hosubincek, groupKey, syunjaro, False, "0", "", Hna, False, 0, False, True, adR.kbysR, "", "", "", "", "") Then
                ' ReDim Preserve grows the array by one slot and keeps existing lines.
                jsh = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(jsh)
                adR.jyR(jsh) = jyR
            End If
        End If
    End Sub
End Class
