' Computes surcharge amounts as a percentage of a base amount, picking the rate from kbysR.KiYs by
' the Yuhyung, Gongsang and ug100 codes. gasanCalculate and gasanCalculateKumak both call
' gasanCalculateBase, and jumsuDangGaesan turns points into an amount depending on a date.
Option Strict Off
Option Explicit On
Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure


Partial Public Class clsCalculate
    '증산을 적용한 가산금 계산후 환산된 금액을 리턴 (가산금액은 gasanKumak)
    Public Function gasanCalculateBase(ByVal Kumak2 As Double, ByVal gasanPer As Double, Optional ByRef gasanKumak As Double = 0, Optional ByVal onlyGasan As Boolean = False) As Double
        ' Rounded before being added, so 10000 at 2.5 percent gives RoundD(250) as the surcharge.
        gasanKumak = RoundD(Kumak2 * (gasanPer / 100))

        If onlyGasan = False Then
            gasanCalculateBase = Kumak2 + gasanKumak
        Else
            gasanCalculateBase = gasanKumak
        End If
    End Function

    ''' <summary>
    ''' Because And binds tighter than Or, "05" alone selects KiYs(7) whatever ug100 is, "09" needs
    ''' ug100 "1", "08" alone selects KiYs(14), "04" needs Gongsang 1, 8 or 9, and anything else
    ''' uses KiYs(1).
    ''' </summary>
    Public Function gasanCalculate(ByRef kbysR As kibonRecord, ByRef Kumak2 As Double, ByRef Yuhyung As String, ByRef Gongsang As String, Optional ByVal ug100 As String = "", Optional ByRef gasanKumak As Double = 0) As Double
        '법정가산금 계산서에 표시여부 구분 잇슴. (가산금 구분에 '법정가산금' 표시해 주어야 한다.) 

        If Trim(Yuhyung) = "05" Or Trim(Yuhyung) = "09" And Trim(ug100) = "1" Then
            '농특세 가산금 비율
            gasanKumak = gasanCalculateBase(Kumak2, kbysR.KiYs(7), , True)
        ElseIf Trim(Yuhyung) = "08" Or Trim(Yuhyung) = "04" And (Trim(Gongsang) = "1" Or Trim(Gongsang) = "8" Or Trim(Gongsang) = "9") Then
            '가산세 세부대항목 비율r1 - 2018. 08. 30. 
            gasanKumak = gasanCalculateBase(Kumak2, kbysR.KiYs(14), , True)
        Else
            '법정가산금(지방세)
            gasanKumak = gasanCalculateBase(Kumak2, kbysR.KiYs(1), , True)
        End If

        gasanCalculate = Kumak2 + gasanKumak
    End Function

    ''' <summary>
    ''' Uses the same rate rules as gasanCalculate and returns the same total, but gives no separate
    ''' surcharge back.
    ''' </summary>
    Public Function gasanCalculateKumak(ByRef kbysR As kibonRecord, ByRef Kumak2 As Double, ByRef Yuhyung As String, ByRef Gongsang As String, Optional ByVal ug100 As String = "") As Double
        '법정가산금 계산서에 표시여부 구분 잇슴. (가산금 구분에 '법정가산금' 표시해 주어야 한다.) 

        If Trim(Yuhyung) = "05" Or Trim(Yuhyung) = "09" And Trim(ug100) = "1" Then
            '농특세 가산금 비율
            gasanCalculateKumak = gasanCalculateBase(Kumak2, kbysR.KiYs(7))
        ElseIf Trim(Yuhyung) = "08" Or Trim(Yuhyung) = "04" And (Trim(Gongsang) = "1" Or Trim(Gongsang) = "8" Or Trim(Gongsang) = "9") Then
            '법정가산금 r1 - 2017. 11. 29. 
            gasanCalculateKumak = gasanCalculateBase(Kumak2, kbysR.KiYs(14))
        Else
            '법정가산금(지방세)
            gasanCalculateKumak = gasanCalculateBase(Kumak2, kbysR.KiYs(1))
        End If

    End Function

    Public Function jumsuDangGaesan(ByRef Ymd As String, ByRef Jumsu As Double, ByRef Jumdan As Double, Optional ByRef Gasan As String = "0") As Double
        ' Ymd is compared as text, which orders correctly only for eight-digit yyyymmdd values.
        If Trim(Ymd) < "20010101" Then
            jumsuDangGaesan = Jumsu
        Else
            ' With Jumsu 12.5 and Jumdan 100, the value passed to RoundD is 1250.
            jumsuDangGaesan = CDec(RoundD(CDec(Jumsu) * CDec(Jumdan), 1))
        End If
    End Function

End Class
