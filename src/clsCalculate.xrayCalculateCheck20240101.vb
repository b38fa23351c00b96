' Adjusts the unit price (Danga) and the per-position code characters (Sanjung) of one jyRecord
' for x-ray and CT items. It reads switches from WSREC, the visit date and patient data from the
' calculateDateRecord, and percentage rates from the KiYs table. The x-ray routine either looks
' the price up again through jkDangaSeek or adds percentage surcharges and discounts to it. The CT
' routine only adds percentage surcharges and discounts. Both change ojyR in place through ByRef.
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports ixdeRel.clsCalculate
Imports pelnodexModCommon.modCommon
Imports pelnodexModels

Partial Public Class clsCalculate

    ''' <summary>
    ''' Applies only to items whose yCode is not in the xrayExCodeExist list. It folds the shot
    ''' count into Sanjung(5), sets flag characters in Sanjung(6) and Sanjung(8), and then either
    ''' prices the joined code again or applies AddPct or MinusPct.
    ''' </summary>
    Private Sub xrayCalculateCheck20240101(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        Dim strTemp As String = ""
        Dim iTemp As Integer
        Dim enderr2 As Double = 0
        Dim jyTemp As String = ""


        ' And binds tighter than Or, so this reads as mCode 11, or mCode 21 with a blank dCode, or
        ' mCode 12/13/14.
        If xrayExCodeExist(ojyR.yCode) = False AndAlso (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "21" And Trim(ojyR.dCode) = "" Or
                (Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14")) Then

            enderr2 = 0
            Dim tmpStr As String
            Dim retStr As String

            ' When Setup6 is "Y", Ilto and Sanjung are left as they are, and the jkDangaSeek
            ' lookup for the count is skipped.
            If UCase(Trim(WSREC.Setup6)) = "Y" Then
                iTemp = CInt(ojyR.Ilto) '촬영횟수

            Else
                ' Type "07" has no cap. For any other type, Ilto above 5 is cut to 5, so a count
                ' of 7 becomes 5.
                If Trim(adR.jrR.Yuhyung) = "07" Then
                Else
                    If ojyR.Ilto > 5 Then
                        ojyR.Ilto = 5
                    End If
                End If

                iTemp = CInt(ojyR.Ilto) '촬영횟수

                ' For a count of 2 to 5, the count moves into Sanjung(5) and Ilto becomes 1, so
                ' the count is carried in the code and not in the quantity. For mCode 12 outside
                ' type "07", Sanjung(5) keeps its earlier value.
                If Trim(adR.jrR.Yuhyung) = "07" Then
                    If ojyR.Ilto > 1 And ojyR.Ilto < 6 Then
                        ojyR.Sanjung(5) = CStr(iTemp)
                        ojyR.Ilto = 1
                    End If
                ElseIf ojyR.Ilto > 1 And ojyR.Ilto < 6 Then
                    If Trim(ojyR.mCode) <> "12" And iTemp > 1 Then
                        ojyR.Sanjung(5) = CStr(iTemp)
                    End If
                    ojyR.Ilto = 1
                End If

                Dim tmpJsc As String
                ' Uses iTemp, the count as it was before Ilto was reset to 1. Example: Ilto 7 with
                ' type "01" gives iTemp 5, Sanjung(5) "5", Ilto 1, and a price looked up for the
                ' five-character code.
                If iTemp > 1 And iTemp < 6 Then
                    tmpJsc = ojyR.Sanjung(1) & ojyR.Sanjung(2) & ojyR.Sanjung(3) & ojyR.Sanjung(4) & ojyR.Sanjung(5)
                    ojyR.Danga = jkDangaSeek(tmpJsc, adR.jrR.Ymd, adR.jrR.Yuhyung,
                                             ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                End If

                enderr2 = 0

            End If

            ' The date is compared as a yyyymmdd string, which orders correctly only for 8-digit
            ' values.
            If Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y" Then
                ojyR.Sanjung(8) = "7"
            End If

            'JSC 설정시 복지카드 할인유무- JSC 포함(11, 12, 13, 14)
            If Trim(ojyR.naiChk) = "Y" Then
                ' For this mCode, 22 never reaches this point, because the outer condition lets
                ' only 11, 12, 13, 14 and 21 in.
                Select Case Trim(ojyR.mCode)
                    Case "11", "12", "13", "14"
                        Select Case adR.swR.Nai                                 '대구만 나이체크
                            Case 1, 2, 3
                                ojyR.Sanjung(6) = "6"
                        End Select
                    Case "21", "22"
                        Select Case adR.swR.Nai
                            Case 1
                                ojyR.Sanjung(6) = "A"
                            Case 2, 3
                                ojyR.Sanjung(6) = "B"
                        End Select
                End Select
            End If

            '좌표설정 체크 - JSC 포함(11, 12, 13, 14)
            If UCase(WSREC.Setup163) <> "Y" And adR.kbysR.KiYs(59) > 0 And UCase(ojyR.xrayChk) = "Y" Then
                ' This branch requires Setup163 not to be "Y". The earlier branch that sets "7"
                ' requires it to be "Y", so only one of them can set Sanjung(8).
                If Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14" Then
                    ojyR.Sanjung(8) = CStr(6)
                End If
            End If

            ' When characters 6 to 9 trim to "000", only the first five characters are kept. That
            ' sends the item to the percentage branch instead of a new lookup.
            strTemp = Join(ojyR.Sanjung, "")
            If (Trim(Mid(strTemp, 6, 4)) = "000") Then  '온냉파 조사
                strTemp = Left(strTemp, 5)
            End If
            ' A code longer than five characters is priced through jkDangaSeek, and AddPct and
            ' MinusPct are not applied in that case.
            If Len(strTemp) > 5 Then
                ojyR.Danga = jkDangaSeek(strTemp, adR.jrR.Ymd, adR.jrR.Yuhyung,
                                             ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
            Else
                '금액 할인 및 할증 - JSC 포함(11, 12, 13, 14)
                Dim amtS As Double
                ' AddPct wins when both are set. Example: Danga 10000 with AddPct 20 gives enderr2
                ' 2000, so Danga becomes 12000.
                If ojyR.AddPct > 0 Then
                    enderr2 += (ojyR.Danga * (ojyR.AddPct / 100))
                ElseIf ojyR.MinusPct > 0 Then
                    enderr2 -= (ojyR.Danga * (ojyR.MinusPct / 100))
                End If
                ojyR.Danga = ojyR.Danga + RoundD(enderr2, 2)
            End If
        End If

    End Sub

    Private Function xrayExCodeExist(ByVal yCode As String) As Boolean                   'int_gubun 2020.04.29
        Dim rtnValue As Boolean = False
        ' The code is upper-cased but not trimmed, so padded codes do not match the list.
        Dim tmpYCode As String = UCase(yCode)

        Select Case tmpYCode
            Case "GB011", "GB012", "GB013", "GB014", "GB015", "GB021", "GB022", "GB023", "GB024", "GB025", "GB031", "GB032", "GB033",
                 "GB034", "GB035", "GB041", "GB042", "GB043", "GB044", "GB045",
                 "HG011", "HG012", "HG013", "HG014", "HG015", "HG021", "HG022", "HG023", "HG024", "HG025", "HG031", "HG032", "HG033",
                 "HG034", "HG035", "HG041", "HG042", "HG043", "HG044", "HG045",
                 "HB011", "HB012", "HB013", "HB014", "HB015", "HB021", "HB022", "HB023", "HB024", "HB025", "HB031", "HB032", "HB033",
                 "HB034", "HB035", "HB041", "HB042", "HB043", "HB044", "HB045",
                 "HG111", "HG121", "HG131", "HG141"
                rtnValue = True

            Case Else
                rtnValue = False
        End Select

        Return rtnValue
    End Function

    ''' <summary>
    ''' Runs only for CT items with Gasan "2". Every surcharge is worked out from the same Danga and
    ''' summed in enderr2, so the rates add instead of compounding.
    ''' </summary>
    Private Sub ctCalculateCheck(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        Dim strTemp As String = ""
        Dim iTemp As Byte
        Dim enderr2 As Double = 0
        Dim ctTemp As Double    'int_gubun 2020.04.29
        Dim jyTemp As String = ""


        'CT 전산청구시
        If Trim(ojyR.Gasan) = "2" And (
           Trim(ojyR.mCode) = "11" Or (Trim(ojyR.mCode) = "21" And Trim(ojyR.dCode) = "") Or
          (Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14")) Then

            enderr2 = 0

            iTemp = CByte(ojyR.Ilto) '촬영횟수(활영부위 차수)

            ' When reading is checked, the price is first scaled to KiYs(218) percent. For
            ' example, 50000 at 90 becomes 45000, and the surcharges below use that scaled price.
            If Trim(adR.jrR.Ymd) >= "20070801" And Trim(adR.hinfoR.readingCheck) = "1" Then
                ojyR.Danga = RoundD(ojyR.Danga * (adR.kbysR.KiYs(218) / 100), 2)
                ojyR.Sanjung(8) = "7"
            End If

            '입원시 금액
            If Trim(ojyR.mCode) = "11" And adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
                ' mCode 11 and 14 use rate KiYs(48) and mCode 13 uses KiYs(84). Each requires Nai
                ' from 1 to 4 and naiChk "Y".
                enderr2 += ojyR.Danga * (adR.kbysR.KiYs(48) / 100)
                ojyR.Sanjung(6) = CStr(3)
            ElseIf Trim(ojyR.mCode) = "13" And adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
                enderr2 += ojyR.Danga * (adR.kbysR.KiYs(84) / 100)
                ojyR.Sanjung(6) = CStr(3)
            ElseIf Trim(ojyR.mCode) = "14" And adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
                enderr2 += ojyR.Danga * (adR.kbysR.KiYs(48) / 100)
                ojyR.Sanjung(6) = CStr(3)
            End If

            '좌표설정 체크
            If Not (Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y") Then  '고도화 일정에 따라 고도화 금일 00시 부터 사용중지
                ' Unlike the x-ray routine, which needs xrayChk to be "Y", any value except "N"
                ' passes here, including blank.
                If adR.kbysR.KiYs(59) > 0 And UCase(Trim(ojyR.xrayChk)) <> "N" Then
                    If (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") And Trim(adR.jrR.Ymd) > "19991114" Then
                        ctTemp = ojyR.Danga * (adR.kbysR.KiYs(59) / 100)
                        ojyR.Sanjung(8) = CStr(6)
                        enderr2 += ctTemp
                    End If
                End If
            End If

            '금액 할인 및 할증
            If ojyR.AddPct > 0 Then
                enderr2 += (ojyR.Danga * (ojyR.AddPct / 100))
            ElseIf ojyR.MinusPct > 0 Then
                enderr2 -= (ojyR.Danga * (ojyR.MinusPct / 100))
            End If
            ' Example: Danga 10000 with KiYs(48) 20, KiYs(59) 10 and AddPct 5 gives 2000 + 1000 +
            ' 500 = 3500, so Danga becomes 13500.
            ojyR.Danga = ojyR.Danga + RoundD(enderr2, 2)
        End If

    End Sub

End Class
