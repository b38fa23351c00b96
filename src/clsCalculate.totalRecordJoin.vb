' Merges calculation results from one set into another and keeps the merged arrays in order.
' totalRecordJoin folds one totalRecord into a running total. The join methods and diseaseAdd feed
' elements one at a time into the insert routines, and diseaseRecordInsert drops a disease whose
' code pair is already present. treatmentSort reorders a treatment array by a concatenated text
' key. Every array here is walked from index 1 to UBound and grown by appending at UBound + 1, so
' slot 0 is never read or written by these methods.
Imports ixdeRelStructure

Partial Public Class clsCalculate
    ''' <summary>
    ''' Folds ototR into totR field by field and changes only totR. Amount fields are added, so
    ''' joining records with bonKumak 1000 and 500 leaves totR.bonKumak at 1500. A few rate, flag
    ''' and code fields are copied instead of added (see below).
    ''' </summary>
    Public Sub totalRecordJoin(ByRef totR As clsCalculateStructure.totalRecord, ByRef ototR As clsCalculateStructure.totalRecord)
        totR.sChong += ototR.sChong
        totR.chongKumak += ototR.chongKumak
        totR.chungKumak += ototR.chungKumak
        totR.bonKumak += ototR.bonKumak
        totR.bigupKumak += ototR.bigupKumak
        totR.jangKumak += ototR.jangKumak
        totR.jiwonKumak += ototR.jiwonKumak
        totR.aChongKumak += ototR.aChongKumak
        totR.bChongKumak += ototR.bChongKumak
        totR.bhChongKumak += ototR.bhChongKumak
        totR.allChongKumak += ototR.allChongKumak
        totR.bChungKumak += ototR.bChungKumak
        totR.uChongKumak += ototR.uChongKumak
        totR.jhBonKumak += ototR.jhBonKumak
        totR.ghKumak += ototR.ghKumak
        totR.pChongKumak += ototR.pChongKumak
        totR.pBonKumak += ototR.pBonKumak
        totR.pChungKumak += ototR.pChungKumak
        totR.pBChungKumak += ototR.pBChungKumak
        totR.dmdKumak += ototR.dmdKumak
        totR.pregKumak += ototR.pregKumak
        totR.pregBigup += ototR.pregBigup
        totR.daebulKumak += ototR.daebulKumak
        totR.sangKumak += ototR.sangKumak
        totR.sBonKumak += ototR.sBonKumak
        totR.bBonKumak += ototR.bBonKumak
        totR.boBonKumak += ototR.boBonKumak
        totR.Kumak1 += ototR.Kumak1
        totR.Kumak2 += ototR.Kumak2
        totR.Kumak3 += ototR.Kumak3
        totR.Kumak4 += ototR.Kumak4
        totR.Kumak5 += ototR.Kumak5
        totR.Kumak6 += ototR.Kumak6
        totR.Kumak7 += ototR.Kumak7
        totR.Kumak8 += ototR.Kumak8
        totR.Sikdae += ototR.Sikdae
        totR.boSikdae += ototR.boSikdae
        totR.gasanSikdae += ototR.gasanSikdae
        totR.CT1 += ototR.CT1
        totR.CT2 += ototR.CT2
        totR.CTkumak += ototR.CTkumak
        totR.MRI1 += ototR.MRI1
        totR.MRI2 += ototR.MRI2
        totR.MRIKumak += ototR.MRIKumak
        totR.AKumak1 += ototR.AKumak1
        totR.AKumak2 += ototR.AKumak2
        totR.BKumak1 += ototR.BKumak1
        totR.BKumak2 += ototR.BKumak2
        totR.drugMargin += ototR.drugMargin
        totR.uKumak1 += ototR.uKumak1
        totR.uKumak2 += ototR.uKumak2
        totR.satJinchal += ototR.satJinchal
        totR.ibwonKumak1 += ototR.ibwonKumak1
        totR.ibwonKumak2 += ototR.ibwonKumak2
        totR.ibChongKumak += ototR.ibChongKumak
        totR.ibChungKumak += ototR.ibChungKumak
        totR.ibBonKumak += ototR.ibBonKumak
        totR.jaeryoKumak += ototR.jaeryoKumak
        totR.p50Kumak1 += ototR.p50Kumak1
        totR.p50Kumak2 += ototR.p50Kumak2
        totR.p50ChongKumak += ototR.p50ChongKumak
        totR.p50BonKumak += ototR.p50BonKumak
        totR.p50ChungKumak += ototR.p50ChungKumak
        totR.p80Kumak1 += ototR.p80Kumak1
        totR.p80Kumak2 += ototR.p80Kumak2
        totR.p80ChongKumak += ototR.p80ChongKumak
        totR.p80BonKumak += ototR.p80BonKumak
        totR.p80ChungKumak += ototR.p80ChungKumak
        totR.jaeryoBon += ototR.jaeryoBon
        totR.jaeryoChung += ototR.jaeryoChung
        totR.jinBon += ototR.jinBon
        totR.jinChung += ototR.jinChung
        totR.yakKumak += ototR.yakKumak
        totR.toyakBon += ototR.toyakBon
        totR.toyakChung += ototR.toyakChung
        totR.dietBon += ototR.dietBon
        totR.dietChung += ototR.dietChung
        ' From here, percentages, classification flags and codes are overwritten rather than
        ' summed, so after several joins totR holds the values of the last record joined.
        totR.dietPercent = ototR.dietPercent
        totR.dietGPercent = ototR.dietGPercent
        totR.bonGubun = ototR.bonGubun
        totR.pregYn = ototR.pregYn
        totR.bonPercent = ototR.bonPercent
        totR.ctPercent = ototR.ctPercent
        totR.gasanYul = ototR.gasanYul
        ' gasanKumak is still accumulated even though gasanYul just above it is overwritten, so
        ' the amount is a total while the rate is only the latest one.
        totR.gasanKumak += ototR.gasanKumak
        totR.bonIndex = ototR.bonIndex
        ' addBigup is summed, unlike the bonIndex and vCode fields around it.
        totR.addBigup += ototR.addBigup
        totR.vCode = ototR.vCode
        totR.Duty = ototR.Duty
        totR.Gonghyu = ototR.Gonghyu
        totR.Night = ototR.Night
        totR.yType = ototR.yType
        totR.drgCode = ototR.drgCode
        ' From this line to the end every field is summed again, so a field added to totalRecord
        ' needs its own line here or it is left out of the total.
        totR.exceptionKumak += ototR.exceptionKumak
        totR.exceptionCTKumak1 += ototR.exceptionCTKumak1
        totR.exceptionCTKumak2 += ototR.exceptionCTKumak2
        totR.isolationRoomKumak += ototR.isolationRoomKumak
        totR.p30Kumak1 += ototR.p30Kumak1
        totR.p30Kumak2 += ototR.p30Kumak2
        totR.p30ChongKumak += ototR.p30ChongKumak
        totR.p30BonKumak += ototR.p30BonKumak
        totR.p30ChungKumak += ototR.p30ChungKumak
        totR.p90Kumak1 += ototR.p90Kumak1
        totR.p90Kumak2 += ototR.p90Kumak2
        totR.p90ChongKumak += ototR.p90ChongKumak
        totR.p90BonKumak += ototR.p90BonKumak
        totR.p90ChungKumak += ototR.p90ChungKumak
        totR.psyKumak1 += ototR.psyKumak1
        totR.psyKumak2 += ototR.psyKumak2
        totR.psyChongKumak += ototR.psyChongKumak
        totR.psyBonKumak += ototR.psyBonKumak
        totR.psyChungKumak += ototR.psyChungKumak
        totR.chunaChongKumak += ototR.chunaChongKumak
        totR.chunaBonKumak += ototR.chunaBonKumak
        totR.chunaChungKumak += ototR.chunaChungKumak
        totR.chunaKumak5 += ototR.chunaKumak5
        totR.chunaKumak8 += ototR.chunaKumak8
        totR.ibwon2RoomKumak += ototR.ibwon2RoomKumak
        totR.ibwon3RoomKumak += ototR.ibwon3RoomKumak
        totR.ibwon2RoomKumak1 += ototR.ibwon2RoomKumak1
        totR.ibwon3RoomKumak1 += ototR.ibwon3RoomKumak1
        totR.ibwon2RoomKumak2 += ototR.ibwon2RoomKumak2
        totR.ibwon3RoomKumak2 += ototR.ibwon3RoomKumak2
        totR.ibwon2RoomKumakNP += ototR.ibwon2RoomKumakNP
        totR.ibwon3RoomKumakNP += ototR.ibwon3RoomKumakNP
        totR.drgBaseIbwonKumak += ototR.drgBaseIbwonKumak
        totR.tejangKumak += ototR.tejangKumak
        totR.requestKumak += ototR.requestKumak
        totR.requestBonKumak += ototR.requestBonKumak
        totR.requestChungKumak += ototR.requestChungKumak
        totR.notPayKumak += ototR.notPayKumak
        totR.drgSikdaeBon += ototR.drgSikdaeBon
        totR.coronaChongKumak += ototR.coronaChongKumak
        totR.coronaKumak += ototR.coronaKumak
        totR.exemptKumak += ototR.exemptKumak
        totR.hideTuberKumak += ototR.hideTuberKumak
        totR.resClinicKumak += ototR.resClinicKumak
        totR.inspectKumak += ototR.inspectKumak
        totR.coronaHomeKumak += ototR.coronaHomeKumak
        totR.covidChongKumak += ototR.covidChongKumak
        totR.covidBonKumak += ototR.covidBonKumak
        totR.covidChungKumak += ototR.covidChungKumak
        totR.covidInjKumak += ototR.covidInjKumak
        totR.p50CoronaKumak += ototR.p50CoronaKumak
        totR.p80CoronaKumak += ototR.p80CoronaKumak
        totR.p30CoronaKumak += ototR.p30CoronaKumak
        totR.p90CoronaKumak += ototR.p90CoronaKumak
        totR.pCoronaJiwonKumak += ototR.pCoronaJiwonKumak
        totR.covMedKumak += ototR.covMedKumak
        totR.covInjKumak += ototR.covInjKumak
        totR.covMedChongKumak += ototR.covMedChongKumak
        totR.covMedBonKumak += ototR.covMedBonKumak
    End Sub
    ''' <summary>
    ''' Passes each element of otrR, from index 1 up, to treatmentRecordInsert, which decides how it
    ''' lands in trR. If otrR only has slot 0, UBound is 0 and nothing is passed.
    ''' </summary>
    Public Sub treatmentRecordJoin(ByRef trR() As clsCalculateStructure.treatmentRecord, ByRef otrR() As clsCalculateStructure.treatmentRecord)
        For r As Long = 1 To UBound(otrR)
            treatmentRecordInsert(trR, otrR(r))
        Next
    End Sub

    ''' <summary>
    ''' Converts each jsRecord, from index 1 up, to a diseaseRecord and inserts it through
    ''' diseaseRecordInsert, so an entry whose skCode and specialCode match one already in dsR is
    ''' dropped.
    ''' </summary>
    Public Sub diseaseAdd(ByRef dsR() As clsCalculateStructure.diseaseRecord, ByRef jsR() As clsCalculateStructure.jsRecord)
        Dim ods As clsCalculateStructure.diseaseRecord
        For r As Long = 1 To UBound(jsR)
            ods = jsToDiseaseRecord(jsR(r))
            diseaseRecordInsert(dsR, ods)
        Next
    End Sub
    ''' <summary>
    ''' Fields that exist in both types are copied. skDRG goes into skLDRG and SpecialCode into
    ''' specialCode. skGubun, drgGubun, Susul, Chakgyungro, Ibgyungro and Jungji have no source and
    ''' are set to empty strings.
    ''' </summary>
    Private Function jsToDiseaseRecord(jsR As clsCalculateStructure.jsRecord) As clsCalculateStructure.diseaseRecord
        jsToDiseaseRecord = New clsCalculateStructure.diseaseRecord With {
            .skGubun = "",
            .skCode = jsR.skCode,
            .skMyung = jsR.skMyung,
            .Symd = jsR.Symd,
            .Part = jsR.Part,
            .Kwamok = jsR.Kwamok,
            .Sanghae = jsR.Sanghae,
            .Result = jsR.Result,
            .specialCode = jsR.SpecialCode,
            .skLDRG = jsR.skDRG,
            .drgGubun = "",
            .docKind = jsR.docKind,
            .docMeonheo = jsR.docMeonheo,
            .Susul = "",
            .Jinchal = jsR.Jinchal,
            .Chakgyungro = "",
            .Ibgyungro = "",
            .Jungji = "",
            .Rein = jsR.Rein,
            .engMyung = jsR.engMyung
        }
    End Function

    ''' <summary>
    ''' Scans slots 1 to UBound of dsR for a record with the same skCode and specialCode and appends
    ''' odsR only when none is found. dsR must already be allocated because UBound is taken on it.
    ''' Each append runs ReDim Preserve, which copies the array, so many inserts cost time
    ''' proportional to the square of the count.
    ''' </summary>
    Public Sub diseaseRecordInsert(ByRef dsR() As clsCalculateStructure.diseaseRecord, ByRef odsR As clsCalculateStructure.diseaseRecord)
        Dim dsTotal As Integer = UBound(dsR)
        Dim r As Integer
        Dim bOK As Boolean = False

        For r = 1 To dsTotal
            ' Both codes are upper-cased before comparing, so "a01" and "A01" with equal special
            ' codes count as the same disease and the first one stored wins.
            If UCase(dsR(r).skCode) = UCase(odsR.skCode) And UCase(dsR(r).specialCode) = UCase(odsR.specialCode) Then
                bOK = True
                Exit For
            End If
        Next

        ' The new record goes into slot UBound + 1, which is slot 1 when dsR starts with only slot
        ' 0. ReDim Preserve keeps the existing entries.
        If bOK = False Then
            dsTotal += 1
            ReDim Preserve dsR(dsTotal)
            dsR(dsTotal) = odsR
        End If
    End Sub
    ''' <summary>
    ''' Because each inserted record becomes part of dsR before the next check, duplicates inside
    ''' odsR itself are also dropped: two entries with the same code pair leave only the first.
    ''' </summary>
    Public Sub diseaseRecordJoin(ByRef dsR() As clsCalculateStructure.diseaseRecord, ByRef odsR() As clsCalculateStructure.diseaseRecord)
        For r As Long = 1 To UBound(odsR)
            diseaseRecordInsert(dsR, odsR(r))
        Next
    End Sub

    ''' <summary>
    ''' Exchange sort in ascending key order over slots 1 to UBound. For each position R, every
    ''' later element with a smaller key is swapped into R. The sort is not stable: keys B, B, A
    ''' (first B is B1, second is B2) end as A, B2, B1.
    ''' </summary>
    Public Sub treatmentSort(ByRef trR() As clsCalculateStructure.treatmentRecord)
        Dim C As Integer
        Dim R As Integer
        Dim r2 As Integer
        Dim temp As clsCalculateStructure.treatmentRecord
        Dim k1 As String = ""
        Dim k2 As String = ""

        C = UBound(trR)
        ' With UBound 0 or 1 the outer loop does not run and the array is unchanged.
        For R = 1 To C - 1
            For r2 = R + 1 To C
                ' The five fields are joined with no separator, so field boundaries are lost.
                ' hCode "AB" with mCode "C" gives the same key as "A" with "BC".
                k1 = trR(R).hCode & trR(R).mCode & trR(R).Yakgu & trR(R).ysCode & trR(R).Ilto
                k2 = trR(r2).hCode & trR(r2).mCode & trR(r2).Yakgu & trR(r2).ysCode & trR(r2).Ilto
                ' Trim strips only the ends of the whole key, not padding between fields. The >
                ' test follows the module's Option Compare setting. The comparison is strict, so
                ' equal keys are never swapped with each other directly.
                If Trim(k1) > Trim(k2) Then
                    temp = trR(r2)
                    trR(r2) = trR(R)
                    trR(R) = temp
                End If
            Next
        Next
    End Sub

End Class
