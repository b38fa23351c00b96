' Turns a jyRecord line into a treatmentRecord, and merges treatment records into an array indexed
' from 1, as part of the partial clsCalculate class. jyToTreadmentRecord copies and trims the
' source fields and recomputes the amount from the unit price and the two counts. When the shared
' WSREC pre-check setting is on, it also runs a clsCalcModule code lookup, and the HANBANG flag
' picks which one. treatmentRecordInsert folds such a record into the first row with the same key
' that also matches on date, total count or daily count. If no row matches, it appends the record.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModels.clsModels
Imports ixdeRelStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Builds and returns a new record from ojyR. The only call that receives ojyR is keySetting.
    ''' jrR and swR supply only the date, type and flag arguments of the pre-check lookup.
    ''' </summary>
    Private Function jyToTreadmentRecord(jrR As jrRecord, swR As swRecord, ojyR As jyRecord, Optional onStat As Boolean = False) As ixdeRelStructure.clsCalculateStructure.treatmentRecord

        Dim trR As ixdeRelStructure.clsCalculateStructure.treatmentRecord = New treatmentRecord
        Dim tOhCode As String = ""
        Dim tOmCode As String = ""

        ' Initialize runs before any field is assigned, so every value set below overrides what it
        ' leaves in place.
        trR.Initialize()

        trR.inOut = ""
        trR.oJinchal = ojyR.oJinchal
        trR.Jinchal = ojyR.Jinchal
        ' keySetting gets ojyR before its Key is read, so the Key copied on the next line is
        ' whatever keySetting leaves there.
        Me.keySetting(ojyR)
        trR.Key = ojyR.Key
        trR.ysCode = ojyR.ysCode
        trR.ysMyung = ojyR.Myung
        trR.Jkymd = ojyR.Jkymd
        trR.Gu = ojyR.Gu
        trR.Wecode = ojyR.Wecode
        trR.yCode = ojyR.yCode
        trR.baseDanga = ojyR.baseDanga
        trR.Danga = ojyR.Danga
        trR.Ilto = ojyR.Ilto
        trR.Haesu = ojyR.Haesu
        trR.hToyak = ojyR.Htoyak
        trR.Chongto = ojyR.Chongto
        trR.Yongbup = ojyR.Yongbup
        ' Kumak is computed here rather than copied: unit price times daily count times total
        ' count, then passed through RoundD. For example, Danga 120.5, Ilto 2 and Chongto 3 give
        ' 723 before rounding.
        trR.Kumak = RoundD(trR.Danga * trR.Ilto * trR.Chongto)
        trR.Yakgu = ojyR.Yakgu
        trR.Gasan = ojyR.Gasan
        trR.jkGu = ojyR.ysGu
        trR.Simya = ojyR.Simya
        trR.sutakGu = ojyR.Sutakgu
        trR.Yoyangno = ojyR.Yoyangno
        trR.Gumsaymd = ojyR.Gumsaymd
        trR.Ymd = ojyR.Ymd
        trR.hCode = ojyR.hCode
        trR.mCode = ojyR.mCode
        trR.Susul = ""
        trR.Tejang = ojyR.Tejang
        trR.Yewe = ojyR.Yewe
        trR.ghChk = ojyR.ghChk
        trR.smChk = ojyR.smChk
        trR.naiChk = ojyR.naiChk
        trR.noinChk = ojyR.noinChk
        trR.Kumak1 = ojyR.Kumak1
        trR.Kumak2 = ojyR.Kumak2
        trR.Kumak3 = ojyR.Kumak3
        trR.Kumak4 = ojyR.Kumak4
        trR.Kumak5 = ojyR.Kumak5
        trR.Kumak6 = ojyR.Kumak6
        trR.Kumak7 = ojyR.Kumak7
        trR.Kumak8 = ojyR.Kumak8
        trR.Kumak9 = ojyR.Kumak9
        trR.Kumak10 = ojyR.Kumak10
        trR.Gyobu = ojyR.Gyobu
        ' Symd stays blank, while the source's start and end dates become Fymd and Lymd.
        ' treatmentRecordInsert compares these two to widen a merged row's span.
        trR.Symd = ""
        trR.Fymd = ojyR.Symd
        trR.Lymd = ojyR.Eymd
        trR.extendCode = ojyR.Extendcode
        trR.Junyong = ojyR.Junyong
        trR.Sungbun = ojyR.Sungbun
        trR.Dur = ojyR.Dur
        trR.Age = ojyR.Age
        trR.AgeDanwi = ojyR.AgeDanwi
        trR.Kwamok = ""
        trR.LTCDRG = ojyR.NotLDRG
        trR.NotJumsu = ojyR.NotJumsu
        trR.notWDRG = ojyR.notWDrg
        trR.Bohoon = ojyR.Bohoon
        trR.ohCode = ojyR.ohCode
        trR.omCode = ojyR.omCode
        trR.dpresYn = ""
        trR.dpresReason = ""
        trR.maxIlto = ojyR.maxIlto
        ' Val reads only the leading number of the text and returns 0 for blank or non-numeric
        ' text, so "12.5x" yields 12.5.
        trR.mDanga = Val(ojyR.Jy17)
        trR.cDanga = Val(ojyR.Jy18)
        trR.drugMargin = Val(ojyR.Jy19)
        trR.dementiaMedi = ""
        trR.hyangMedi = ""
        trR.dLiquid = False
        trR.drgDanga = 0.0#
        trR.drgKumak = 0.0#
        trR.drgGasan = ""
        trR.U100 = Trim(ojyR.Jy27)
        trR.JS005 = ""
        trR.JS006 = ""
        trR.JS007 = ""
        trR.JS008 = ""
        trR.JT001 = ""
        trR.JT007 = ""
        trR.JT007Auto = False
        trR.JT017 = ""
        trR.JT019 = ""
        trR.JT020 = ""
        trR.JT023 = ""
        trR.wJX999 = ""
        trR.docKind = ojyR.docKind
        trR.docMeonheo = ojyR.docMeonheo
        trR.shCode = ""
        trR.smCode = ""
        trR.ehCode = ""
        trR.emCode = ""
        trR.medGubun = Trim(ojyR.Jy28)
        trR.drgGubun = ""
        trR.drgSono = ""
        trR.drgAddSuga = ""
        trR.drgYCode = ""
        trR.drugMarginCode = ""

        trR.ibIndex = Trim(ojyR.Jy38)
        trR.ibwonKumak1 = 0
        trR.ibwonKumak2 = 0
        trR.tewonYak = Trim(ojyR.TewonYak)
        trR.bedGubun = ojyR.bedGubun
        trR.gasanKumak = ojyR.gasanKumak

        trR.bonKumak = ojyR.bonKumak
        trR.chungKumak = ojyR.chungKumak
        ' At this point allKumak and bigupKumak hold the same values as Kumak3 and Kumak4.
        ' treatmentRecordInsert sums each of them separately.
        trR.allKumak = ojyR.Kumak3
        trR.bigupKumak = ojyR.Kumak4
        trR.dpGubun = ojyR.dpGubun
        trR.dpCode = ojyR.dpCode
        trR.dpYoyangkiho = ojyR.SutakKiho

        trR.addCode = Trim(ojyR.Jy36)
        trR.notAdd = Trim(ojyR.Etc15)

        trR.Chamgo = Trim(ojyR.Chamgo)
        trR.Saup = ojyR.Saup
        trR.Hanbang = ojyR.Hanbang
        trR.exCheck = ojyR.exCheck

        trR.bedIndex = ojyR.bedIndex
        trR.bedReason = ojyR.bedReason
        trR.bedReasonText = ojyR.bedReasonText
        trR.bedYmd = ojyR.bedYmd
        trR.bedDay = ojyR.bedDay
        trR.drgBaseIbwonKumak = ojyR.drgBaseIbwonKumak
        trR.drgAddIbwonKumak = ojyR.drgAddIbwonKumak
        trR.drgPer = ojyR.drgPer
        trR.tejangExist = ojyR.tejangExist
        trR.JunyongMyung = ojyR.JunyongMyung
        trR.infectSupervision = Trim(ojyR.infectSupervision)
        trR.safeSupervision = Trim(ojyR.safeSupervision)
        trR.notPayAdd = Trim(ojyR.notPayAdd)
        trR.notAmount = Trim(ojyR.notAmount)
        trR.npNot = Trim(ojyR.npNot)
        trR.hemoNot = Trim(ojyR.hemoNot)
        trR.overNot = Trim(ojyR.overNot)
        trR.overChongto = ojyR.overChongto
        trR.Gongsang = Trim(ojyR.Gongsang)
        trR.isInspect = ojyR.isInspect
        trR.drgIndex = ojyR.drgIndex
        trR.drgNotItem = ojyR.drgNotItem
        trR.notActing = ojyR.notActing
        trR.autoSuga = ojyR.autoSuga
        trR.Changeymd = Trim(ojyR.Changeymd)
        ' This replaces the docKind copied from ojyR.docKind earlier, so the returned record
        ' carries the trimmed Kind value.
        trR.docKind = Trim(ojyR.Kind)
        trR.bonPercent = ojyR.bonPercent
        trR.Amp = ojyR.Amp
        trR.originIlto = ojyR.originIlto
        trR.restIlto = ojyR.restIlto
        trR.isTrust = ojyR.isTrust
        trR.Giwang = ojyR.Giwang
        trR.covMedType = ojyR.covMedType
        trR.onlyMedicalJumsu = ojyR.onlyMedicalJumsu

        '* 사전점검 사용시 처치사용 점검해야 함. 20130401
        If WSREC.preCheckUsing = True Then
            ' The lookup receives local copies of ohCode and omCode instead of the record's own
            ' fields. The other code and amount arguments are passed straight from trR.
            tOhCode = trR.ohCode
            tOmCode = trR.omCode
            ' HANBANG selects the lookup variant. Only hmCodeSeek also receives npAddSuga, the
            ' supervision and not-pay fields, and the fixed trailing arguments "N", False, "0" and
            ' "".
            If HANBANG = True Then
                clsCalcModule.hmCodeSeekH("C", jrR.Ymd, jrR.Yuhyung, jrR.Gongsang, tOhCode, tOmCode, trR.ehCode, trR.emCode, trR.Kumak1, trR.Kumak2, trR.Kumak3, trR.Kumak4, trR.U100, trR.Yakgu, trR.Gu, trR.Gasan, trR.sutakGu, trR.yCode, trR.LTCDRG, trR.notWDRG, trR.tewonYak, swR.Sw23, swR.Sw5, swR.Sw18, swR.Npyn, swR.Tusukyn)
            Else
                clsCalcModule.hmCodeSeek("C", jrR.Ymd, jrR.Yuhyung, jrR.Gongsang, tOhCode, tOmCode, trR.ehCode, trR.emCode, trR.Kumak1, trR.Kumak2, trR.Kumak3, trR.Kumak4, trR.U100, trR.Yakgu, trR.Gu, trR.Gasan, trR.sutakGu, trR.yCode, trR.LTCDRG, trR.notWDRG, trR.tewonYak, swR.Sw23, swR.Sw5, swR.Sw18, swR.Npyn, swR.Tusukyn, trR.npAddSuga, trR.infectSupervision, trR.safeSupervision, trR.npNot, trR.hemoNot, "N", False, "0", "")

            End If
        End If

        Return trR

    End Function

    ''' <summary>
    ''' Merges otrR into trR, which is used from index 1; slot 0 is never read or written. trR is
    ''' ByRef because ReDim Preserve builds a new array, and the caller must see it.
    ''' </summary>
    Public Sub treatmentRecordInsert(ByRef trR() As treatmentRecord, ByRef otrR As treatmentRecord)

        Dim i As Integer
        Dim j As Integer
        Dim isIn As Boolean

        ' With UBound 0 the loop does not run, and the record is stored at index 1.
        j = UBound(trR)
        isIn = False
        For i = 1 To j
            ' Keys match regardless of letter case. Only the first row that matches both the key
            ' and one of the branches is merged, because each branch ends with Exit For.
            If UCase(trR(i).Key) = UCase(otrR.Key) Then
                ' The branches are tested in this order. hCode "04" with the same date and both
                ' counts equal adds the daily counts. The same date and total count adds the daily
                ' counts. An equal daily count on any date adds the total counts. For example, a
                ' row with Ilto 2, Chongto 3 merged with Ilto 2, Chongto 4 on another date becomes
                ' Chongto 7 with Ilto unchanged.
                If Trim(trR(i).hCode) = "04" And Trim(trR(i).Ymd) = Trim(otrR.Ymd) And trR(i).Chongto = otrR.Chongto And trR(i).Ilto = otrR.Ilto Then
                    trR(i).Ilto = trR(i).Ilto + otrR.Ilto
                    ' Only Kumak, Kumak1 to Kumak5 and the five named amounts are summed. Kumak6
                    ' to Kumak10 keep the existing row's values.
                    trR(i).Kumak = trR(i).Kumak + otrR.Kumak
                    trR(i).Kumak1 = trR(i).Kumak1 + otrR.Kumak1
                    trR(i).Kumak2 = trR(i).Kumak2 + otrR.Kumak2
                    trR(i).Kumak3 = trR(i).Kumak3 + otrR.Kumak3
                    trR(i).Kumak4 = trR(i).Kumak4 + otrR.Kumak4
                    trR(i).Kumak5 = trR(i).Kumak5 + otrR.Kumak5

                    trR(i).gasanKumak = trR(i).gasanKumak + otrR.gasanKumak
                    trR(i).bonKumak = trR(i).bonKumak + otrR.bonKumak
                    trR(i).chungKumak = trR(i).chungKumak + otrR.chungKumak
                    trR(i).allKumak = trR(i).allKumak + otrR.allKumak
                    trR(i).bigupKumak = trR(i).bigupKumak + otrR.bigupKumak
                    ' This keeps the earliest non-blank first date: a blank existing date is
                    ' always replaced, and otherwise a non-blank incoming date wins only if it
                    ' sorts lower. Dates are compared as strings, so this holds only for
                    ' same-width digits; "9" sorts after "10".
                    If Trim(trR(i).Fymd) = "" Or (Trim(otrR.Fymd) <> "" And Trim(trR(i).Fymd) > Trim(otrR.Fymd)) Then
                        trR(i).Fymd = Trim(otrR.Fymd)
                    End If
                    ' This keeps the latest last date, also by string comparison. A blank incoming
                    ' date never replaces a non-blank one, because blank sorts lowest.
                    If Trim(trR(i).Lymd) = "" Or Trim(trR(i).Lymd) < Trim(otrR.Lymd) Then
                        trR(i).Lymd = Trim(otrR.Lymd)
                    End If
                    isIn = True
                    Exit For
                ElseIf Trim(trR(i).Ymd) = Trim(otrR.Ymd) And trR(i).Chongto = otrR.Chongto Then
                    trR(i).Ilto = trR(i).Ilto + otrR.Ilto
                    trR(i).Kumak = trR(i).Kumak + otrR.Kumak
                    trR(i).Kumak1 = trR(i).Kumak1 + otrR.Kumak1
                    trR(i).Kumak2 = trR(i).Kumak2 + otrR.Kumak2
                    trR(i).Kumak3 = trR(i).Kumak3 + otrR.Kumak3
                    trR(i).Kumak4 = trR(i).Kumak4 + otrR.Kumak4
                    trR(i).Kumak5 = trR(i).Kumak5 + otrR.Kumak5

                    trR(i).gasanKumak = trR(i).gasanKumak + otrR.gasanKumak
                    trR(i).bonKumak = trR(i).bonKumak + otrR.bonKumak
                    trR(i).chungKumak = trR(i).chungKumak + otrR.chungKumak
                    trR(i).allKumak = trR(i).allKumak + otrR.allKumak
                    trR(i).bigupKumak = trR(i).bigupKumak + otrR.bigupKumak
                    If Trim(trR(i).Fymd) = "" Or (Trim(otrR.Fymd) <> "" And Trim(trR(i).Fymd) > Trim(otrR.Fymd)) Then
                        trR(i).Fymd = Trim(otrR.Fymd)
                    End If
                    If Trim(trR(i).Lymd) = "" Or Trim(trR(i).Lymd) < Trim(otrR.Lymd) Then
                        trR(i).Lymd = Trim(otrR.Lymd)
                    End If
                    isIn = True
                    Exit For
                ElseIf trR(i).Ilto = otrR.Ilto Then
                    trR(i).Chongto = trR(i).Chongto + otrR.Chongto
                    trR(i).Kumak = trR(i).Kumak + otrR.Kumak
                    trR(i).Kumak1 = trR(i).Kumak1 + otrR.Kumak1
                    trR(i).Kumak2 = trR(i).Kumak2 + otrR.Kumak2
                    trR(i).Kumak3 = trR(i).Kumak3 + otrR.Kumak3
                    trR(i).Kumak4 = trR(i).Kumak4 + otrR.Kumak4
                    trR(i).Kumak5 = trR(i).Kumak5 + otrR.Kumak5
                    trR(i).gasanKumak = trR(i).gasanKumak + otrR.gasanKumak
                    trR(i).bonKumak = trR(i).bonKumak + otrR.bonKumak
                    trR(i).chungKumak = trR(i).chungKumak + otrR.chungKumak
                    trR(i).allKumak = trR(i).allKumak + otrR.allKumak
                    trR(i).bigupKumak = trR(i).bigupKumak + otrR.bigupKumak
                    If Trim(trR(i).Fymd) = "" Or (Trim(otrR.Fymd) <> "" And Trim(trR(i).Fymd) > Trim(otrR.Fymd)) Then
                        trR(i).Fymd = Trim(otrR.Fymd)
                    End If
                    If Trim(trR(i).Lymd) = "" Or Trim(trR(i).Lymd) < Trim(otrR.Lymd) Then
                        trR(i).Lymd = Trim(otrR.Lymd)
                    End If
                    isIn = True
                    Exit For
                End If
            End If
        Next i
        ' No row matched, so the array grows by one with its existing rows preserved, and otrR is
        ' stored in the new last slot.
        If isIn = False Then
            j = j + 1
            ReDim Preserve trR(j)
            trR(j) = otrR
            If Trim(trR(j).Fymd) = "" Then
                trR(j).Fymd = otrR.Fymd
            End If
            If Trim(trR(j).Lymd) = "" Then
                trR(j).Lymd = otrR.Lymd
            End If

        End If

    End Sub
End Class
