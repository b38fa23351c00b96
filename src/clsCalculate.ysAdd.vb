' Builds one filled jyRecord from a code, a source jrRecord and many optional overrides. It
' returns False when the code is blank, when the lookup reports a non-empty ReadResult, or when an
' exception is raised; otherwise it returns True. The code is first rewritten by a "ZZZ" rule that
' depends on WSREC, then looked up with ysReadFromCode. Fields are copied, mostly trimmed, from
' jrR and the lookup result wysR, and the optional arguments override price, counts, grouping and
' sub-codes. jyR is reset at the start, and keySetting runs last, after every field is in place.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports ixdeRelStructure.clsStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexVarSetup.clsVarSetup
Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate


#Region "Private Function ysAdd"
    Private Function ysAdd(ByRef ysCode As String, ByRef jrR As jrRecord, ByRef jyR As jyRecord, Optional ByRef dangaApply As Boolean = False, _
                            Optional ByRef Danga As Double = 0, Optional ByRef Sanjung As String = "000", Optional ByRef Ilto As Double = 0, _
                            Optional ByRef Chongto As Integer = 0, Optional ByRef dpGubun As String = "", Optional ByRef dpCode As String = "", _
                            Optional ByRef bigupTrue As Boolean = False, Optional ByRef ibIndex As String = "0", Optional ByRef gHo As String = "", _
                            Optional ByVal tJinchal As String = "", Optional ByVal LDRGTrue As Boolean = False, Optional ByRef LDRGPer As Double = 0, _
                            Optional ByRef tewonYak As Boolean = False, Optional ByRef kumakApply As Boolean = False, _
                            Optional ByVal kbysR As kibonRecord = Nothing, Optional ByVal jumDanga As Double = 0, _
                            Optional ByVal wDRGCode As Boolean = False, Optional ByVal bedGubun As String = "", _
                            Optional ByVal bedReason As String = "", Optional ByVal bedReasonText As String = "", Optional ByVal bedYmd As String = "", Optional ByVal bedGradeIlsu As String = "", _
                            Optional ByVal oGu As String = "", Optional ByVal Rymd As String = "") As Boolean
        Dim gu As String = ""
        Dim dpinvoke As Boolean = False

        ' The result starts as True; only the blank-code, ReadResult and exception paths turn it
        ' to False.
        ysAdd = True
        ' jyR is reset before the blank check, so even a False return leaves the caller's record
        ' initialized but without a key.
        jyR.Initialize()

        If Trim(ysCode) = "" Then
            Return False
        End If

        ' An 8-character code starting with "ZZZ" in any case keeps only its last three characters
        ' behind a new prefix. For example, "zzz12345" with Local "M" and CityYn True becomes
        ' "ZZZ92345". Because ysCode is ByRef, the caller sees the rewritten code.
        If UCase(Strings.Left(ysCode, 3)) = "ZZZ" And Len(ysCode) = 8 Then
            If UCase(WSREC.Local) = "M" Then
                If WSREC.CityYn Then
                    ysCode = "ZZZ92" & Mid(ysCode, 6, 3)
                Else
                    ysCode = "ZZZ93" & Mid(ysCode, 6, 3)
                End If
            Else
                ysCode = "ZZZ91" & Mid(ysCode, 6, 3)
            End If
        End If
        Try

            ' The lookup date is Rymd when it is not blank; otherwise it is jrR.Ymd.
            Dim wysR As wysRecord = ysReadFromCode(ysCode, If(Trim(Rymd) <> "", Rymd, jrR.Ymd), jrR.Yuhyung, gu, dpinvoke)
            ' Any non-blank ReadResult stops here with False, before any field is copied.
            If Trim(wysR.ReadResult) <> "" Then '청구보류
                ysAdd = False
                Exit Function
            End If

            jyR.Saup = Trim(jrR.Saup)
            jyR.Weibgu = Trim(jrR.Weibgu)
            jyR.Chart = Trim(jrR.Chart)
            jyR.Yuhyung = Trim(jrR.Yuhyung)
            jyR.oJinchal = Trim(jrR.Jinchal)
            ' Jinchal prefers the tJinchal argument over jrR.IJinchal, but the fallback for
            ' tJinchal itself is jrR.Jinchal. That fallback value drives the Etc8 step further
            ' down.
            jyR.Jinchal = If(Trim(tJinchal) <> "", tJinchal, Trim(jrR.IJinchal))
            If Trim(tJinchal) = "" Then
                tJinchal = jrR.Jinchal
            End If
            jyR.Ymd = Trim(jrR.Ymd)
            jyR.Dd = Trim(jrR.Dd)
            jyR.Kwamok = Trim(jrR.Kwamok)
            jyR.ysCode = Trim(ysCode)
            jyR.Myung = Trim(wysR.korMyung)
            jyR.Gu = ""
            ' Gu is set only when bigupTrue. The lookup's "3" becomes "2" and "4" becomes "3";
            ' "1", "5" and "6" pass through, and any other value leaves Gu blank. A non-blank oGu
            ' overrides the result either way.
            If bigupTrue Then
                gu = Trim(wysR.Gu)
                Select Case gu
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
            If Trim(oGu) <> "" Then
                jyR.Gu = oGu
            End If
            jyR.Yewe = Trim(wysR.Yewe)
            ' Price priority is LDRGTrue first, then dangaApply, then the lookup price. With
            ' LDRGPer 80 and a lookup price of 1000, Danga is RoundD(800, 2, ...). Jumsu is set
            ' equal to Danga in every branch.
            If LDRGTrue Then
                If LDRGPer > 0 Then
                    jyR.Danga = RoundD(wysR.Danga * (LDRGPer / 100), 2, False, "")
                Else
                    jyR.Danga = wysR.Danga
                End If

                jyR.Jumsu = jyR.Danga
            ElseIf dangaApply Then
                jyR.Danga = Danga
                jyR.Jumsu = Danga
            Else
                jyR.Danga = wysR.Danga
                jyR.Jumsu = wysR.Danga
            End If
            ' A positive Ilto sets both Ilto and Haesu; otherwise both are 1. Chongto likewise
            ' defaults to 1 unless a positive value is given.
            jyR.Haesu = 1
            jyR.Ilto = 1
            If Ilto > 0 Then
                jyR.Ilto = Ilto
                jyR.Haesu = Ilto
            End If
            jyR.Chongto = 1
            If Chongto > 0 Then
                jyR.Chongto = Chongto
            End If
            jyR.Htoyak = 1
            jyR.Yakgu = Trim(wysR.Yakgu)
            jyR.Yongbup = ""
            jyR.Gumsaymd = ""
            jyR.Changeymd = ""
            jyR.Simya = ""
            ' A non-blank gHo keeps the first four characters of the lookup yCode and appends
            ' gHo's first character. For example, "ABCDE" with gHo "7" gives "ABCD7".
            If Trim(gHo) = "" Then
                jyR.yCode = Trim(wysR.yCode)
            Else
                jyR.yCode = Left(Trim(wysR.yCode), 4) & Left(Trim(gHo), 1)
            End If
            ' ReDim gives indices 0 to 9; index 0 is never filled. Elements 1 to 9 are filled only
            ' when Yakgu is "1".
            ReDim jyR.Sanjung(9)
            If Trim(jyR.Yakgu) = "1" Then
                ' When Sanjung is numerically positive, its first four characters replace yCode
                ' from position 6 on. For example, "ABCD7" with Sanjung "0012" gives "ABCD70012".
                ' The default "000" leaves yCode unchanged.
                If myVal(Sanjung) > 0 Then
                    jyR.yCode = Left(jyR.yCode, 5) & Left(Sanjung, 4)
                End If
                jyR.Sanjung(1) = Left(jyR.yCode, 1)
                jyR.Sanjung(2) = Mid(jyR.yCode, 2, 1)
                jyR.Sanjung(3) = Mid(jyR.yCode, 3, 1)
                jyR.Sanjung(4) = Mid(jyR.yCode, 4, 1)
                ' Element 5 takes gHo directly, which matches the character already placed at
                ' position 5 of yCode.
                If Trim(gHo) <> "" Then
                    jyR.Sanjung(5) = Left(Trim(gHo), 1)
                Else
                    jyR.Sanjung(5) = Mid(jyR.yCode, 5, 1)
                End If
                ' Positions 6 to 8 of yCode default to "0" when yCode is too short, while element
                ' 9 stays an empty string in that case.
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
            jyR.hCode = Trim(wysR.hCode)
            jyR.mCode = Trim(wysR.mCode)
            jyR.Sutakgu = "0"
            jyR.Yoyangno = ""
            ' Both dpGubun and dpCode must be non-blank; otherwise Yoyangno stays "" and the dp
            ' fields keep their initialized values.
            If Trim(dpGubun) <> "" And Trim(dpCode) <> "" Then
                jyR.dpGubun = dpGubun
                jyR.dpCode = dpCode
                jyR.Yoyangno = dpYoyangkihoSeek(dpGubun, dpCode)
            End If
            jyR.Amp = Trim(wysR.Amp)
            ' Any Amp other than "1" or "2", including blank, is normalized to 0.
            If Trim(jyR.Amp) <> "1" And Trim(jyR.Amp) <> "2" Then
                jyR.Amp = 0
            End If
            jyR.dCode = Trim(wysR.Dcode)
            jyR.Jy1 = Trim(wysR.Gu)
            jyR.ysGu = jyR.Jy1
            jyR.Gasan = Trim(wysR.Gasan)
            jyR.ghChk = Trim(wysR.ghChk)
            jyR.naiChk = Trim(wysR.naiChk)
            jyR.noinChk = Trim(wysR.noinChk)
            jyR.smChk = Trim(wysR.smChk)
            jyR.xrayChk = Trim(wysR.xrayChk)
            jyR.maChk = Trim(wysR.maChk)
            jyR.ycodeChk = Trim(wysR.ycodeChk)
            jyR.gsChk = Trim(wysR.gsChk)
            jyR.Dur = Trim(wysR.Dur)
            jyR.Age = Trim(wysR.Age)
            jyR.AgeDanwi = Trim(wysR.ageDanwi)
            jyR.Sungbun = Trim(wysR.Sungbun)
            jyR.NotJumsu = Trim(wysR.notJumsu)
            jyR.NotLDRG = Trim(wysR.notLDRG)
            jyR.Bigup = Trim(wysR.Bigup)
            jyR.Bohoon = Trim(wysR.Bohoon)
            jyR.Jy20 = Trim(wysR.Wys4)
            ' wDRGCode forces Jy20 to "1" before it is copied to notWDrg.
            If wDRGCode Then
                jyR.Jy20 = "1"
            End If
            jyR.notWDrg = jyR.Jy20
            jyR.Jy2 = Trim(wysR.Wys11) '비알칸여부
            jyR.drgPCA = jyR.Jy2
            jyR.Jy17 = 0 '동일코드 체크_회계사기준 청구금액
            jyR.Jy18 = 0 '동일코드 체크금액
            jyR.Jy19 = 0 '동일코드 체크금액
            jyR.Etc8 = "" '본인부담율산정대상 진찰료 CODE
            jyR.Etc9 = "" '본인부담율산정대상 진찰료 이민구분
            jyR.Etc10 = "" '본인부담율산정대상 진찰료 다기관여부
            ' The fixed-width yyyymmdd strings compare correctly as text. Only from 20130701 on,
            ' and with a tJinchal present, are Etc8 to Etc10 filled, with JinchalCheck2 receiving
            ' Etc9 and Etc10 as its targets.
            If Trim(jrR.Ymd) >= "20130701" And Trim(tJinchal) <> "" Then
                jyR.Etc8 = tJinchal
                JinchalCheck2(tJinchal, jrR.Ymd, jyR.Etc9, jyR.Etc10, "", "")
            End If
            jyR.inJinchal = jyR.Etc8
            jyR.docKind = jyR.Etc9
            jyR.docMeonheo = jyR.Etc10
            jyR.Jy36 = wysR.Wys10 '에이즈여부
            jyR.Jy38 = ibIndex '입원등급
            jyR.jyEtc1 = wysR.hCode
            jyR.ohCode = wysR.hCode
            jyR.Jy40 = wysR.mCode
            jyR.omCode = wysR.mCode
            jyR.TewonYak = "0"
            If tewonYak Then
                jyR.TewonYak = "1"
            End If
            jyR.Jy29 = Trim(wysR.Ymd)
            jyR.Jkymd = Trim(wysR.Ymd)
            jyR.Jy27 = Trim(wysR.Wys7)
            jyR.Jy28 = Trim(wysR.Wys12)
            jyR.Jy34 = Trim(wysR.Wys8)
            ' Jy34 and Jy37 are normalized to "0" unless they are exactly "1".
            If Trim(jyR.Jy34) <> "1" Then jyR.Jy34 = "0"
            jyR.Jy36 = Trim(wysR.Wys10)
            jyR.Jy37 = Trim(wysR.Wys9)
            If Trim(jyR.Jy37) <> "1" Then jyR.Jy37 = "0"
            jyR.bCode = Trim(wysR.buCode)
            jyR.jCode = Trim(wysR.Wys2)
            jyR.jumDanga = jumDanga
            jyR.onlyMedicalJumsu = Trim(wysR.onlyMedicalJumsu)
            ' When no Etc8 was set, inJinchal falls back to the Jinchal chosen earlier.
            If Trim(jyR.inJinchal) = "" Then
                jyR.inJinchal = jyR.Jinchal
            End If
            jyR.bedGubun = bedGubun
            jyR.bedReason = bedReason
            jyR.bedReasonText = bedReasonText
            jyR.bedYmd = bedYmd
            jyR.bedDay = "0"
            ' bedDay is derived only for Yuhyung "07" with bedGubun "2" or "3". Reason "M" gives
            ' "2". Reason "E" gives "2", or "1" when Val(bedGradeIlsu) exceeds 7; for example, "8"
            ' gives "1" and "7" gives "2". Every other case keeps "0".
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
            ' The row covers a single day, so both the start and end dates equal Ymd.
            jyR.Symd = jyR.Ymd
            jyR.Eymd = jyR.Ymd
            jyR.drgPer = 1
            jyR.drgIndex = "0"
            jyR.drgNotItem = "0"
            jyR.autoSuga = True
            ' keySetting runs after every field is assigned, so any field it reads already holds
            ' its final value.
            keySetting(jyR)
        Catch ex As Exception
            ErrLog2(ex.Message, True)
            Return False
        End Try
    End Function
#End Region

End Class
