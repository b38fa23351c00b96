' Builds one item record (a jyRecord) from a code looked up through ysReadFromCodeH, and adds two
' extra lines to a calculation record when a count reaches a threshold. AddHanbangClaimItem fills
' the caller's jyR from the lookup result myr, the visit record jrR and optional overrides, then
' passes it to keySetting. It returns False instead of raising. sikdaeCheckYongyang and
' sikdaeCheckJori each build a line through AddHanbangClaimItem or ysAdd, re-round its Danga,
' price it with the Ilto and Chongto of a given line ojyR, and append it to adR.jyR. Both read the
' shared WSREC.Local setting to pick their threshold.
Imports ixdeRelStructure.clsCalculateStructure
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon.modCommon
Imports pelnodexVarSetup.TemporaryVarSetup
Imports System.Data.SqlClient

Partial Public Class clsCalculate
    ''' <summary>
    ''' ysCode is ByRef, so a rewritten ZZZ code reaches the caller. Returns True only when the
    ''' lookup succeeds and every step through keySetting finishes; on a failure after the lookup,
    ''' jyR keeps whatever was filled before the exit.
    ''' </summary>
    Private Function AddHanbangClaimItem(ByRef ysCode As String, ByRef jrR As jrRecord, ByRef jyR As jyRecord, Optional ByRef dangaApply As Boolean = False, Optional ByRef Danga As Double = 0, Optional ByRef Sanjung As String = "000", Optional ByRef Ilto As Double = 0, Optional ByRef Chongto As Integer = 0, Optional ByRef dpGubun As String = "", Optional ByRef dpCode As String = "", Optional ByRef bigupTrue As Boolean = False, Optional ByRef ibIndex As String = "0", Optional ByRef gHo As String = "", Optional tJinchal As String = "", Optional LDRGTrue As Boolean = False, Optional ByRef LDRGPer As Double = 0, Optional ByRef tewonYak As Boolean = False, Optional ByRef kumakApply As Boolean = False, Optional kbysR As kibonRecord = Nothing, Optional bedGubun As String = "", Optional bedReason As String = "", Optional bedReasonText As String = "", Optional bedYmd As String = "", Optional bedGradeIlsu As String = "") As Boolean
        ' Initialize runs before the blank-code check, so even a False result leaves jyR cleared
        ' rather than holding the caller's earlier contents.
        jyR.Initialize()

        If Trim(ysCode) = "" Then
            AddHanbangClaimItem = False
            Exit Function
        End If

        ' Eight-character codes starting with ZZZ, in any case, get characters 4 and 5 replaced by
        ' a pair chosen from WSREC, keeping characters 6 to 8; for example ZZZ12345 becomes
        ' ZZZ92345 with Local M and CityYn True, ZZZ93345 with Local M and CityYn False, and
        ' ZZZ91345 with any other Local.
        If UCase(Left(ysCode, 3)) = "ZZZ" And Len(ysCode) = 8 Then
            If UCase(WSREC.Local) = "M" Then
                If WSREC.CityYn = True Then
                    ysCode = "ZZZ92" & Mid(ysCode, 6, 3)
                Else
                    ysCode = "ZZZ93" & Mid(ysCode, 6, 3)
                End If

            Else
                ysCode = "ZZZ91" & Mid(ysCode, 6, 3)

            End If
        End If

        Try
            Dim myr As wysRecord
            myr = ysReadFromCodeH(ysCode, jrR.Ymd, jrR.Yuhyung, "", False)
            ' A non-blank ReadResult marks a failed lookup; the function then returns False
            ' without filling jyR further.
            If Trim(myr.ReadResult) <> "" Then
                AddHanbangClaimItem = False
                Exit Function
            End If

            jyR.Saup = Trim(jrR.Saup)
            jyR.Weibgu = Trim(jrR.Weibgu)
            jyR.Chart = Trim(jrR.Chart)
            jyR.Yuhyung = Trim(jrR.Yuhyung)
            jyR.oJinchal = Trim(jrR.Jinchal)
            ' Jinchal prefers the tJinchal argument and falls back to jrR.IJinchal, while oJinchal
            ' always keeps jrR.Jinchal.
            jyR.Jinchal = If(Trim(tJinchal) <> "", tJinchal, Trim(jrR.IJinchal))

            ' tJinchal is passed by value, so this fallback only feeds the Etc8 and JinchalCheck2
            ' step below.
            If Trim(tJinchal) = "" Then tJinchal = jrR.Jinchal

            jyR.Ymd = Trim(jrR.Ymd)
            jyR.Dd = Trim(jrR.Dd)
            jyR.Kwamok = Trim(jrR.Kwamok)
            jyR.ysCode = Trim(ysCode)

            jyR.Myung = Trim(myr.korMyung)

            ' Gu is set only when bigupTrue; the looked-up Gu maps 1 to 1, 3 to 2, 4 to 3, 5 to 5
            ' and 6 to 6, and any other value, 2 included, leaves it blank.
            jyR.Gu = ""
            If bigupTrue = True Then
                Select Case Trim(myr.Gu)
                    Case "1"
                        jyR.Gu = "1"
                    Case "3"
                        jyR.Gu = "2"
                    Case "4"
                        jyR.Gu = "3"
                    Case "5"
                        jyR.Gu = "5"
                    Case "6"
                        jyR.Gu = "6"
                End Select
            End If


            jyR.Yewe = Trim(myr.Yewe)

            ' With LDRGTrue the looked-up Danga is scaled by LDRGPer percent (1000 at 80 gives 800
            ' before RoundD), or kept when LDRGPer is zero or less; otherwise the caller's Danga
            ' is used only when dangaApply is set. Jumsu equals the chosen Danga in every branch.
            If LDRGTrue = True Then
                If LDRGPer > 0 Then
                    jyR.Danga = RoundD(myr.Danga * (LDRGPer / 100), 2, False, "")
                Else
                    jyR.Danga = myr.Danga
                End If
                jyR.Jumsu = jyR.Danga
            Else
                If dangaApply = True Then
                    jyR.Danga = Danga
                    jyR.Jumsu = Danga
                Else
                    jyR.Danga = myr.Danga
                    jyR.Jumsu = myr.Danga

                End If
            End If
            ' Ilto and Chongto default to 1 and take the caller's value only when it is positive,
            ' so zero or negative inputs never reach the line.
            jyR.Ilto = 1
            If Ilto > 0 Then
                jyR.Ilto = Ilto

            End If

            jyR.Haesu = 1

            jyR.Chongto = 1
            If Chongto > 0 Then
                jyR.Chongto = Chongto

            End If

            jyR.Htoyak = 1

            jyR.Yongbup = ""
            jyR.Gumsaymd = ""
            jyR.Changeymd = ""
            jyR.Simya = ""
            jyR.Yakgu = Trim(myr.Yakgu)


            ' With gHo given, yCode keeps the first four characters of the looked-up code and
            ' takes the first character of gHo as its fifth.
            If Trim(gHo) = "" Then
                jyR.yCode = Trim(myr.yCode)
            Else
                jyR.yCode = Left(Trim(myr.yCode), 4) & Left(Trim(gHo), 1)
            End If
            ' Slot 0 of Sanjung is never written here, and slots 1 to 9 are filled only when Yakgu
            ' is 1.
            ReDim jyR.Sanjung(0 To 9)

            ' When Sanjung parses above zero through myVal, its first four characters replace
            ' everything after the fifth character of yCode. The slots then hold single characters
            ' of yCode, with 6 to 8 set to 0 when yCode is too short: ABCDE gives A, B, C, D, E,
            ' 0, 0, 0 and blank.
            If Trim(jyR.Yakgu) = "1" Then
                If myVal(Sanjung) > 0 Then
                    jyR.yCode = Left(jyR.yCode, 5) & Left(Sanjung, 4)

                End If
                jyR.Sanjung(1) = Left(jyR.yCode, 1)
                jyR.Sanjung(2) = Mid(jyR.yCode, 2, 1)
                jyR.Sanjung(3) = Mid(jyR.yCode, 3, 1)
                jyR.Sanjung(4) = Mid(jyR.yCode, 4, 1)

                If Trim(gHo) <> "" Then
                    jyR.Sanjung(5) = Left(Trim(gHo), 1)
                Else
                    jyR.Sanjung(5) = Mid(jyR.yCode, 5, 1)

                End If

                If Mid(jyR.yCode, 6, 1) = "" Then
                    jyR.Sanjung(6) = "0"
                Else
                    jyR.Sanjung(6) = Mid(jyR.yCode, 6, 1)

                End If

                If Mid(jyR.yCode, 7, 1) = "" Then
                    jyR.Sanjung(7) = "0"
                Else
                    jyR.Sanjung(7) = Mid(jyR.yCode, 7, 1)

                End If

                If Mid(jyR.yCode, 8, 1) = "" Then
                    jyR.Sanjung(8) = "0"
                Else
                    jyR.Sanjung(8) = Mid(jyR.yCode, 8, 1)
                End If
                jyR.Sanjung(9) = Mid(jyR.yCode, 9, 1)

            End If
            jyR.hCode = Trim(myr.hCode)
            jyR.mCode = Trim(myr.mCode)

            jyR.Sutakgu = "0"
            jyR.Yoyangno = ""
            ' Yoyangno is looked up through dpYoyangkihoSeek only when both dpGubun and dpCode are
            ' non-blank; otherwise Yoyangno stays blank and the dp fields are not assigned.
            If Trim(dpGubun) <> "" And Trim(dpCode) <> "" Then
                jyR.dpGubun = dpGubun
                jyR.dpCode = dpCode
                jyR.Yoyangno = dpYoyangkihoSeek(dpGubun, dpCode)
            End If


            jyR.Amp = Trim(myr.Amp)
            ' Amp is normalized to 1, 2 or 0; any other looked-up value, blank included, becomes
            ' 0.
            If Trim(jyR.Amp) <> "1" And Trim(jyR.Amp) <> "2" Then
                jyR.Amp = "0"

            End If
            jyR.dCode = Trim(myr.Dcode)
            jyR.Jy1 = Trim(myr.Gu)
            jyR.ysGu = jyR.Jy1

            jyR.Gasan = Trim(myr.Gasan)

            jyR.ghChk = Trim(myr.ghChk)
            jyR.naiChk = Trim(myr.naiChk)
            jyR.noinChk = Trim(myr.noinChk)
            jyR.smChk = Trim(myr.smChk)
            jyR.xrayChk = Trim(myr.xrayChk)
            jyR.maChk = Trim(myr.maChk)
            jyR.ycodeChk = Trim(myr.ycodeChk)
            jyR.gsChk = Trim(myr.gsChk)
            jyR.Dur = Trim(myr.Dur)
            jyR.Age = Trim(myr.Age)
            jyR.AgeDanwi = Trim(myr.ageDanwi)
            jyR.Sungbun = Trim(myr.Sungbun)
            jyR.NotJumsu = Trim(myr.notJumsu)
            jyR.NotLDRG = Trim(myr.notLDRG)
            jyR.Bigup = Trim(myr.Bigup)
            jyR.Bohoon = Trim(myr.Bohoon)

            ' Several looked-up values are stored under two field names (Jy20 and notWDrg, Jy2 and
            ' drgPCA, and below Jy29 and Jkymd, jyEtc1 and ohCode, Jy40 and omCode); changing one
            ' assignment leaves its twin as it was.
            jyR.Jy20 = Trim(myr.Wys4)
            jyR.notWDrg = jyR.Jy20

            jyR.Jy2 = Trim(myr.Wys11)
            jyR.drgPCA = jyR.Jy2

            jyR.Jy17 = 0
            jyR.Jy18 = 0
            jyR.Jy19 = 0



            jyR.Etc8 = ""
            jyR.Etc9 = ""
            jyR.Etc10 = ""

            ' Etc8 to Etc10 are filled only when Ymd is at or after the cutoff in a plain string
            ' comparison and a Jinchal value is present; Etc9 and Etc10 are passed to
            ' JinchalCheck2.
            If Trim(jrR.Ymd) >= "20130701" And Trim(tJinchal) <> "" Then
                jyR.Etc8 = tJinchal
                JinchalCheck2(tJinchal, jrR.Ymd, jyR.Etc9, jyR.Etc10, "", "")
            End If

            ' inJinchal, docKind and docMeonheo copy Etc8 to Etc10 after that step; inJinchal
            ' falls back to jyR.Jinchal further down when still blank.
            jyR.inJinchal = jyR.Etc8
            jyR.docKind = jyR.Etc9
            jyR.docMeonheo = jyR.Etc10

            jyR.Jy38 = ibIndex
            jyR.jyEtc1 = myr.hCode
            jyR.ohCode = myr.hCode
            jyR.Jy40 = myr.mCode
            jyR.omCode = myr.mCode

            jyR.TewonYak = "0"
            If tewonYak = True Then jyR.TewonYak = "1"

            jyR.Jy29 = Trim(myr.Ymd)
            jyR.Jkymd = Trim(myr.Ymd)
            jyR.Jy27 = Trim(myr.Wys7)
            jyR.Jy28 = Trim(myr.Wys12)
            ' Jy36 takes only the fourth character of Wys3, untrimmed, and Jy37 is forced to 1 or
            ' 0.
            jyR.Jy36 = Mid(myr.Wys3, 4, 1)
            jyR.Jy37 = Trim(myr.Wys9)
            If Trim(jyR.Jy37) <> "1" Then jyR.Jy37 = "0"

            jyR.bCode = Trim(myr.buCode)
            jyR.jCode = Trim(myr.Wys2)
            jyR.Hanbang = "Y"

            If Trim(jyR.inJinchal) = "" Then jyR.inJinchal = jyR.Jinchal

            jyR.bedGubun = bedGubun
            jyR.bedReason = bedReason
            jyR.bedReasonText = bedReasonText
            jyR.bedYmd = bedYmd
            jyR.bedDay = "0"

            ' bedDay stays 0 unless Yuhyung is 07 and bedGubun is 2 or 3; reason M then gives 2,
            ' and reason E gives 2, or 1 when bedGradeIlsu exceeds 7 (10 gives 1, 7 gives 2).
            ' bedReason is upper-cased but not trimmed, so a padded value matches neither case.
            If Trim(jrR.Yuhyung) = "07" Then
                Select Case Trim(jyR.bedGubun)
                    Case "2", "3"
                        Select Case UCase(jyR.bedReason)
                            Case "M"
                                jyR.bedDay = "2"

                            Case "E"
                                jyR.bedDay = "2"
                                If Val(bedGradeIlsu) > 7 Then
                                    jyR.bedDay = "1"
                                End If

                        End Select
                End Select

            End If

            ' Symd and Eymd both equal Ymd, so the line covers a single day.
            jyR.Symd = jyR.Ymd
            jyR.Eymd = jyR.Ymd
            jyR.autoSuga = True


            ' keySetting receives jyR only after every field above is set.
            keySetting(jyR)

            AddHanbangClaimItem = True

        Catch ex As Exception
            ' Any exception is logged through ErrLog2 and becomes False.
            ErrLog2(ex.Message, True)
            AddHanbangClaimItem = False

        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the count passes the threshold and the line could be built; otherwise
    ''' adR.jyR is left untouched and the result is False.
    ''' </summary>
    Public Function sikdaeCheckYongyang(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, Optional tHanbang As Boolean = False, Optional otherIndex As String = "") As Boolean
        Dim iLimit As Integer
        Dim ysCode As String
        Dim myjyR As jyRecord = New jyRecord

        sikdaeCheckYongyang = False

        ' The required dietitianCount is 2 when WSREC.Local is M and 1 for any other Local, so a
        ' count of 1 with Local M adds nothing.
        If (myVal(adR.hinfoR.dietitianCount) >= 2 And UCase(WSREC.Local) = "M") Or
        (myVal(adR.hinfoR.dietitianCount) >= 1 And UCase(WSREC.Local) <> "M") Then

            ' tHanbang picks both the code and the builder: AddHanbangClaimItem with its defaults,
            ' or ysAdd with explicit arguments.
            If tHanbang = True Then
                ysCode = "00070010"
            Else
                ysCode = "Z0010"

            End If


            If tHanbang = True Then
                If AddHanbangClaimItem(ysCode, adR.jrR, myjyR) = False Then
                    sikdaeCheckYongyang = False
                    Exit Function
                End If
            Else
                If ysAdd(ysCode, adR.jrR, myjyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") = False Then
                    sikdaeCheckYongyang = False
                    Exit Function
                End If
            End If



            ' Yakgu 1 or 2 with NotJumsu 1 goes through RoundD with 0 or 1 as its second argument
            ' depending on Gasan; Yakgu 1 or 2 otherwise is converted by jumsuDangGaesan with
            ' KiYs(114) of adR.kbysR; any other Yakgu goes through RoundD with 0 and False.
            If Trim(myjyR.Yakgu) = "1" Or Trim(myjyR.Yakgu) = "2" Then
                If Trim(myjyR.NotJumsu) = "1" Then
                    If Trim(myjyR.Gasan) = "1" Then
                        '원내, 정수입일반수가
                        myjyR.Danga = RoundD(myjyR.Danga, 0, True, "")
                    Else
                        '보험
                        myjyR.Danga = RoundD(myjyR.Danga, 1, True, "")
                    End If

                Else
                    myjyR.Danga = jumsuDangGaesan(adR.jrR.Ymd, myjyR.Danga, adR.kbysR.KiYs(114), myjyR.Gasan)
                End If
            Else
                myjyR.Danga = RoundD(myjyR.Danga, 0, False, "")
            End If

            ' Ilto, Haesu and Chongto come from ojyR, but Kumak uses only Danga times Ilto times
            ' Chongto: Danga 500, Ilto 3 and Chongto 2 give 3000, whatever Haesu is.
            myjyR.Ilto = ojyR.Ilto
            myjyR.Haesu = ojyR.Haesu
            myjyR.Chongto = ojyR.Chongto
            myjyR.Kumak = myjyR.Danga * myjyR.Ilto * myjyR.Chongto

            ' The amount goes into Kumak1 when Gasan is 1 and into Kumak2 otherwise; the other
            ' field keeps its initial value.
            If Trim(myjyR.Gasan) = "1" Then
                myjyR.Kumak1 = myjyR.Kumak
            Else
                myjyR.Kumak2 = myjyR.Kumak
            End If


            If Trim(otherIndex) <> "" Then myjyR.Giwang = otherIndex

            ' adR.jyR grows by one and the new line fills the last slot; the array must already be
            ' allocated, since UBound on an unallocated array raises an exception.
            iLimit = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(0 To iLimit)
            adR.jyR(iLimit) = myjyR

            sikdaeCheckYongyang = True

        End If
    End Function

    ''' <summary>
    ''' Same flow as sikdaeCheckYongyang, but the threshold reads cookerCount and the codes differ.
    ''' </summary>
    Public Function sikdaeCheckJori(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, Optional tHanbang As Boolean = False, Optional otherIndex As String = "") As Boolean
        Dim iLimit As Integer
        Dim ysCode As String
        Dim myjyR As jyRecord = New jyRecord

        sikdaeCheckJori = False

        ' A cookerCount of 2 is needed when Local is M, and 1 for any other Local.
        If (myVal(adR.hinfoR.cookerCount) >= 2 And UCase(WSREC.Local) = "M") Or
        (myVal(adR.hinfoR.cookerCount) >= 1 And UCase(WSREC.Local) <> "M") Then

            If tHanbang = True Then
                ysCode = "00070011"
            Else
                ysCode = "Z0011"

            End If


            If tHanbang = True Then
                If AddHanbangClaimItem(ysCode, adR.jrR, myjyR) = False Then
                    sikdaeCheckJori = False
                    Exit Function
                End If
            Else
                If ysAdd(ysCode, adR.jrR, myjyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") = False Then
                    sikdaeCheckJori = False
                    Exit Function
                End If
            End If


            ' The two functions price their lines alike only while this block matches the one in
            ' sikdaeCheckYongyang.
            If Trim(myjyR.Yakgu) = "1" Or Trim(myjyR.Yakgu) = "2" Then
                If Trim(myjyR.NotJumsu) = "1" Then
                    If Trim(myjyR.Gasan) = "1" Then
                        '원내, 정수입일반수가
                        myjyR.Danga = RoundD(myjyR.Danga, 0, True, "")
                    Else
                        '보험
                        myjyR.Danga = RoundD(myjyR.Danga, 1, True, "")
                    End If

                Else
                    myjyR.Danga = jumsuDangGaesan(adR.jrR.Ymd, myjyR.Danga, adR.kbysR.KiYs(114), myjyR.Gasan)
                End If
            Else
                myjyR.Danga = RoundD(myjyR.Danga, 0, False, "")
            End If

            myjyR.Ilto = ojyR.Ilto
            myjyR.Haesu = ojyR.Haesu
            myjyR.Chongto = ojyR.Chongto
            ' Haesu is left out of Kumak here as well.
            myjyR.Kumak = myjyR.Danga * myjyR.Ilto * myjyR.Chongto

            If Trim(myjyR.Gasan) = "1" Then
                myjyR.Kumak1 = myjyR.Kumak
            Else
                myjyR.Kumak2 = myjyR.Kumak
            End If


            If Trim(otherIndex) <> "" Then myjyR.Giwang = otherIndex

            ' Each call appends after every existing line, so the order in adR.jyR follows call
            ' order.
            iLimit = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(0 To iLimit)
            adR.jyR(iLimit) = myjyR

            sikdaeCheckJori = True

        End If
    End Function

End Class
