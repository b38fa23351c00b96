Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure

Imports MySql.Data.MySqlClient
Imports pelnodexModCommon.clsCalcModule

''' <summary>
''' Module fields are shared by every caller and keep their values between calls; the Friend ones
''' below are visible across the assembly.
''' </summary>
Module modCalculate
    ''' <summary>
    ''' Holder for fees, day counts and amounts. As a Structure it is copied on assignment, so
    ''' changing a copy does not reach the original; call Initialize before reuse so no value
    ''' lingers from an earlier record.
    ''' </summary>
    Public Structure phamSwRecord
        Dim Ghyn As String
        Dim Nai As Integer
        Dim jojeFee As Double
        Dim oiyongFee As Double
        Dim jusaFee As Double
        Dim mediKeepFee As Double
        Dim jojeIlsu As Integer
        Dim oiyogilsu As Integer
        Dim jusaIlsu As Integer
        Dim jusaCnt As Integer
        Dim packIlsu As Integer
        Dim mediIlsu As Integer
        Dim Chong As Double
        Dim Bon As Double
        Dim JusaMinusKumak As Double
        Dim Kumak As Double
        Dim Kumak1 As Double
        Dim Kumak2 As Double
        Dim satKumak As Double
        Dim satRest As Double
        Dim jaeryoFee As Double
        Dim bigupFee As Double
        Dim bonPercent As Double
        ''' <summary>
        ''' Sets Ghyn to an empty string rather than leaving it Nothing, and every numeric field to
        ''' zero.
        ''' </summary>
        Public Sub Initialize()
            Ghyn = ""
            Nai = 0
            jojeFee = 0
            oiyongFee = 0
            jusaFee = 0
            mediKeepFee = 0
            jojeIlsu = 0
            oiyogilsu = 0
            jusaIlsu = 0
            jusaCnt = 0
            packIlsu = 0
            mediIlsu = 0
            Chong = 0
            Bon = 0
            JusaMinusKumak = 0
            Kumak = 0
            Kumak1 = 0
            Kumak2 = 0
            satKumak = 0
            satRest = 0
            jaeryoFee = 0
            bigupFee = 0
            bonPercent = 0
        End Sub
    End Structure

    ''' <summary>
    ''' Header-level values kept as plain strings; Initialize gives each one an empty string so a
    ''' reused variable starts blank rather than holding Nothing or an earlier record's data.
    ''' </summary>
    Public Structure preCheckRecord
        Dim Gubun As String

        Dim Key As String
        Dim Chart As String
        Dim Suname As String
        Dim Jumin As String
        Dim Yuhyung As String
        Dim Weibgu As String
        Dim Jongbl As String
        Dim Gongsang As String
        Dim Kwamok As String
        Dim Ibymd As String
        Dim Ymd As String

        Dim Chojae As String

        Dim pregnantYN As String
        Dim docKind As String
        Dim docMeonheo As String

        Dim vCode As String
        Public Sub Initialize()
            Gubun = ""
            Key = ""
            Chart = ""
            Suname = ""
            Jumin = ""
            Yuhyung = ""
            Weibgu = ""
            Jongbl = ""
            Gongsang = ""
            Kwamok = ""
            Ibymd = ""
            Ymd = ""
            Chojae = ""
            pregnantYN = ""
            docKind = ""
            docMeonheo = ""
            vCode = ""
        End Sub
    End Structure
    ''' <summary>
    ''' One diagnosis line for the 'B' output of preDiseaseSetting; Seq counts only the non-blank
    ''' codes that were written.
    ''' </summary>
    Public Structure preDiseaseRecord
        Dim Gubun As String
        Dim Seq As Integer
        Dim skGubun As String
        Dim skCode As String
        Public Sub Initialize()
            Gubun = ""
            Seq = 0
            skGubun = ""
            skCode = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Working record for preTreatmentSetting. Its fields feed the 15 pipe-separated values of one
    ''' 'C' line, except ysCode, which serves only as the fallback for yCode. Initialize matters
    ''' here because Yewe, Tewonyak and trustYN are set only on some paths and must otherwise stay
    ''' empty.
    ''' </summary>
    Public Structure preTreatmentRecord
        Dim Gubun As String
        Dim Seq As Integer
        Dim Yakgu As String

        Dim ysCode As String
        Dim yCode As String
        Dim hCode As String
        Dim mCode As String
        Dim Danga As Double
        Dim Ilto As Double
        Dim Ilsu As Integer
        Dim hToyak As Double
        Dim InOut As String
        Dim Yewe As String
        Dim Tewonyak As String
        Dim Gu As String
        Dim trustYN As String
        Public Sub Initialize()
            Gubun = ""
            Seq = 0
            Yakgu = ""

            ysCode = ""
            yCode = ""
            hCode = ""
            mCode = ""
            Danga = 0
            Ilto = 0
            Ilsu = 0
            hToyak = 0
            InOut = ""
            Yewe = ""
            Tewonyak = ""
            Gu = ""
            trustYN = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Every field is a String, so any number held here is already text in whatever width its
    ''' writer chose.
    ''' </summary>
    Public Structure smartCheckPatientRecord
        Dim Gubun As String
        Dim Version As String
        Dim Yoyangkiho As String
        Dim Jumin As String
        Dim Seosik As String
        Dim Kwamok As String
        Dim Symd As String
        Dim Ilsu As String
        Dim VCode As String
        Dim Suname As String
        Dim Chart As String
        Public Sub Initialize()
            Gubun = ""
            Version = ""
            Yoyangkiho = ""
            Jumin = ""
            Seosik = ""
            Kwamok = ""
            Symd = ""
            Ilsu = ""
            VCode = ""
            Suname = ""
            Chart = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Working record for smartDiseaseSetting, written as 'Gubun|skCode|skGubun'.
    ''' </summary>
    Public Structure smartCheckDiseaseRecord
        Dim Gubun As String
        Dim skCode As String
        Dim skGubun As String
        Public Sub Initialize()
            Gubun = ""
            skCode = ""
            skGubun = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Working record for smartTreatmentSetting. All fields are text because the numbers are
    ''' written zero-padded with the decimal point removed. hCode and mCode reach the output only
    ''' joined as hmCode, giving 12 fields per line.
    ''' </summary>
    Public Structure smartCheckTreatmentRecord
        Dim Gubun As String
        Dim lineNO As String
        Dim hmCode As String
        Dim Yakgu As String
        Dim yCode As String
        Dim ysCode As String
        Dim Ilto As String
        Dim Chonto As String
        Dim hToyak As String
        Dim Ymd As String
        Dim Wecode As String
        Dim exCode As String
        Dim hCode As String
        Dim mCode As String
        Public Sub Initialize()
            Gubun = ""
            lineNO = ""
            hmCode = ""
            Yakgu = ""
            yCode = ""
            ysCode = ""
            Ilto = ""
            Chonto = ""
            hToyak = ""
            Ymd = ""
            Wecode = ""
            exCode = ""
            hCode = ""
            mCode = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Process-wide switches, all False until some caller sets them; as module fields they keep
    ''' their value from one call to the next.
    ''' </summary>
    Friend HANBANG As Boolean = False
    Friend MOVINGDATA As Boolean = False
    Friend YONGSUTRUE As Boolean = False
    Friend DETAILTRUE As Boolean = False
    Friend NHICLIST As Boolean = False
    Friend STATTRUE As Boolean = False

    Friend NONMSGBOX As Boolean = False

    ''' <summary>
    ''' Copies what a calculation pass needs from the admission record itR and the reception record
    ''' jrR into a new calculateListRecord. Symd and Eymd both take jrR.Ymd, so the record spans
    ''' that single day, and prevBonKumak carries itR.sangKumak forward.
    ''' </summary>
    Public Function clRecordSetting(ByVal itR As ittRecord, ByVal jrR As jrRecord) As calculateListRecord
        Dim clR As New calculateListRecord

        With clR
            .itAuto = itR.itAuto
            .chAuto = itR.chAuto
            .Saup = jrR.Saup
            .Weibgu = jrR.Weibgu
            .Chart = jrR.Chart
            .Yuhyung = jrR.Yuhyung
            .Jinchal = jrR.Jinchal
            .FIbymd = itR.FIbymd
            .Ibymd = itR.Ibymd
            .Teymd = itR.Teymd
            .Jabo = itR.Jaboyn
            ' Reads .Weibgu, so it must stay after the line that sets it from jrR. A Weibgu of '
            ' 1' trims to '1' and takes the admission's Kwamok; any other value takes the
            ' reception's.
            .Kwamok = If(Trim(.Weibgu) = "1", itR.Kwamok, jrR.Kwamok)
            .Symd = jrR.Ymd
            .Eymd = jrR.Ymd
            .Startymd = itR.Startymd
            .bohunGubun = jrR.bohunGubun
            .prevBonKumak = itR.sangKumak
            .sangGubun = itR.sangGubun
            .Chojae = jrR.Chojae
            .Gongsang = jrR.Gongsang
            ' Pregnant is filled from jrR.Gongje, since jrR supplies no field of that name here.
            .Pregnant = jrR.Gongje
        End With

        Return clR
    End Function

    ''' <summary>
    ''' Fills the caller's apiR in place (ByRef). Ids and dates come from clR, personal details from
    ''' wjR, and bsCode comes last through a database lookup.
    ''' </summary>
    Public Sub apiRecordSetting(ByRef apiR As accountPatientInfoRecord, ByVal wjR As wjtRecord, ByVal clR As calculateListRecord)

        With apiR
            .Saup = clR.Saup
            .Weibgu = clR.Weibgu
            .Chart = clR.Chart
            .Yuhyung = clR.Yuhyung
            .Jinchal = clR.Jinchal
            .Suname = wjR.Suname
            .Sex = wjR.Sex
            ' Val reads the leading digits of at most the first three characters of NaiGaesan's
            ' result. A result beginning '45' gives 45; one beginning with a non-digit gives 0.
            .Age = Val(Left(NaiGaesan(clR.Symd, wjR.Jumin), 3))
            .birthDay = wjR.BirthDay
            .Jumin = wjR.Jumin
            .Symd = clR.Symd
            .Eymd = clR.Eymd
            .Jongbl = wjR.Jongbl
            .saupKiho = wjR.SaupKiho
            ' Queries the shared myCon over the span clR.Ibymd to clR.Eymd. Inside the With,
            ' .bsCode is apiR's own field; whether it changes depends on how bshJinchalSeek
            ' declares that parameter.
            bshJinchalSeek(myCon, .Chart, clR.Ibymd, clR.Eymd, .bsCode)
        End With

    End Sub

    ''' <summary>
    ''' Builds a code from oSanjung by overwriting positions. A non-blank Pos1 replaces the first
    ''' character, Pos2 the second, Pos3 everything from the third on, and Pos4 everything from the
    ''' fourth on; a blank Pos leaves its position as it is. Example: oSanjung 'A' with Pos1 '1' and
    ''' the other defaults goes 'A', '1', '10', '100' and returns '100'; adding Pos4 '5' returns
    ''' '1005'.
    ''' </summary>
    Public Function sanjungMaking(ByVal oSanjung As String, Optional ByVal Pos1 As String = "0", Optional ByVal Pos2 As String = "0", Optional ByVal Pos3 As String = "0", Optional ByVal Pos4 As String = "") As String
        Dim rtSanjung As String = ""

        rtSanjung = oSanjung

        If Trim(Pos1) <> "" Then
            ' Mid from position 2 of a one-character or empty string is empty, so a short input
            ' simply grows: '' becomes '0' with the default Pos1.
            rtSanjung = Pos1 & Mid(rtSanjung, 2)
        End If

        If Trim(Pos2) <> "" Then
            ' Left of an empty string is empty, so when the input is empty and Pos1 blank, Pos2
            ' lands in the first position.
            rtSanjung = Left(rtSanjung, 1) & Pos2 & Mid(rtSanjung, 3)
        End If

        If Trim(Pos3) <> "" Then
            ' Drops everything after the second character before appending Pos3. With the default
            ' '0', a longer input loses its tail before Pos4 is applied.
            rtSanjung = Left(rtSanjung, 2) & Pos3
        End If

        If Trim(Pos4) <> "" Then
            ' Appends to at most the first three characters; if the string is shorter, Pos4 just
            ' follows what is there.
            rtSanjung = Left(rtSanjung, 3) & Pos4
        End If

        ' With all defaults every input ends as '000' and so returns empty. Only an exact '000' is
        ' blanked, so '0000' from Pos4 '0' is returned as it is.
        If Trim(rtSanjung) = "000" Then
            rtSanjung = ""
        End If

        Return rtSanjung
    End Function

    ''' <summary>
    ''' Maps Yuhyung to the output code. '05', with spaces trimmed, gives '2'; anything else, blank
    ''' included, gives '1'.
    ''' </summary>
    Public Function preCheckYuhyungSeek(ByVal Yuhyung As String) As String
        Dim rtCode As String

        Select Case Trim(Yuhyung)
            Case "05"
                rtCode = "2"
            Case Else
                rtCode = "1"
        End Select

        Return rtCode
    End Function

    ''' <summary>
    ''' Only Jongbl '7' is recoded, and the result depends on the site setup
    ''' WorkRecords(Saup).kSetup10 and on Weibgu. Either 'M' in any case or Weibgu '1' gives '6';
    ''' otherwise it gives '8'. Example: kSetup10 'm' with Weibgu '2' gives '6', while kSetup10 'X'
    ''' with Weibgu '2' gives '8'.
    ''' </summary>
    Public Function preCheckJongblSeek(ByVal Jongbl As String, ByVal Saup As String, ByVal Weibgu As String) As String
        Dim rtCode As String

        Select Case Trim(Jongbl)
            ' The test uses the trimmed value, but these branches return Jongbl as passed,
            ' surrounding spaces included.
            Case "1", "2", "4", "9"
                rtCode = Jongbl
            Case "7"
                ' WorkRecords is indexed by Saup, so Saup must name an entry there.
                If UCase(WorkRecords(Saup).kSetup10) = "M" Then
                    rtCode = "6"
                ElseIf Trim(Weibgu) = "1" Then
                    rtCode = "6"
                Else
                    rtCode = "8"
                End If
            Case Else
                rtCode = Jongbl
        End Select

        Return rtCode
    End Function

    ''' <summary>
    ''' UCase without Trim, so ' 1' matches nothing and falls to 'F', and a lower-case 'a' gives
    ''' 'B'. Values 1, 3, 5 and anything unknown give 'F'; 2, 4, 6 give 'I'; 9 gives 'P'.
    ''' </summary>
    Public Function preCheckChojaeSeek(ByVal Chojae As String) As String
        Dim rtCode As String

        Select Case UCase(Chojae)
            Case "1", "3", "5"
                rtCode = "F"
            Case "2", "4", "6"
                rtCode = "I"
            Case "9"
                rtCode = "P"
            Case "A"
                rtCode = "B"
            Case Else
                rtCode = "F"
        End Select

        Return rtCode
    End Function

    ''' <summary>
    ''' Appends one 'B|Seq|skGubun|skCode' line per diagnosis to dsL. The list is a reference type,
    ''' so the caller's list grows even though it is passed ByVal. dsR is read from index 1.
    ''' Example: codes '', 'J00.1' with skGubun '2', and 'K29.7' with skGubun '3' give 'B|1|1|J001'
    ''' and 'B|2|3|K297'.
    ''' </summary>
    Public Sub preDiseaseSetting(ByVal dsL As List(Of String), ByVal dsR() As diseaseRecord)
        Dim preDsR As New preDiseaseRecord
        Dim i As Integer = 0
        Dim seq As Integer = 0
        Dim inputTxt As String = ""

        For i = 1 To UBound(dsR)
            ' Blank codes are skipped before seq advances, so the numbering has no gaps.
            If Trim(dsR(i).skCode) = "" Then Continue For

            seq += 1
            preDsR.Initialize()

            With preDsR
                .Gubun = "B"
                .Seq = seq
                ' The first written diagnosis is always '1' whatever its stored skGubun; later
                ' ones keep '3' and turn every other value into '2'.
                If seq = 1 Then
                    .skGubun = "1"
                Else
                    .skGubun = If(Trim(dsR(i).skGubun) = "3", "3", "2")
                End If
                ' Dots are removed, so 'J00.1' is written 'J001'.
                .skCode = Replace(dsR(i).skCode, ".", "")

                inputTxt = .Gubun & "|" & CStr(.Seq) & "|" & .skGubun & "|" & .skCode
                dsL.Add(inputTxt)
            End With
        Next
    End Sub
    ''' <summary>
    ''' A Gu of 1, 2, 5, 6, 8 or 9 forces 'X' whatever Yakgu holds. Otherwise Yakgu '7' and '8' both
    ''' become '8', and every other Yakgu passes through unchanged. Example: Gu '3' with Yakgu '7'
    ''' gives '8'; Gu '5' with Yakgu '3' gives 'X'. Gu is compared without trimming.
    ''' </summary>
    Private Function preCheckYakguSeek(ByVal Yakgu As String, ByVal Gu As String) As String
        Dim rtCode As String

        Select Case UCase(Gu)
            Case "1", "2", "5", "6", "8", "9"
                rtCode = "X"
            Case Else
                Select Case UCase(Yakgu)
                    Case "1", "2", "3", "4"
                        rtCode = Yakgu
                    Case "7", "8"
                        rtCode = "8"
                    Case Else
                        rtCode = Yakgu
                End Select
        End Select

        Return rtCode
    End Function

    ''' <summary>
    ''' Recodes Gu for output. Values 1, 2, 5, 6, 8 and 9 give '3'; '3' gives '2'; A, B, D and E
    ''' give '8', '7', '6' and '9'; '0', blank and anything else give '1'. UCase is applied, so 'a'
    ''' maps like 'A'.
    ''' </summary>
    Private Function preCheckGuSeek(ByVal Gu As String) As String
        Dim rtCode As String

        Select Case UCase(Gu)
            Case "1", "2", "5", "6", "8", "9"
                rtCode = "3"
            Case "3"
                rtCode = "2"
            Case "A"
                rtCode = "8"
            Case "B"
                rtCode = "7"
            Case "D"
                rtCode = "6"
            Case "E"
                rtCode = "9"
            Case Else
                rtCode = "1"
        End Select

        Return rtCode
    End Function

    ''' <summary>
    ''' Appends one 15-field 'C' line to trL for each treatment row that has a ysCode and an
    ''' accepted Gu, numbering them by seq from 1. Most fields pass through preCheckYakguSeek or
    ''' preCheckGuSeek, or follow the InOut, Tewonyak and trustYN rules below. trR is read from
    ''' index 1, and because arrays are references, the Gu normalisation below changes the caller's
    ''' rows.
    ''' </summary>
    Public Sub preTreatmentSetting(ByVal trL As List(Of String), ByVal trR() As treatmentRecord)
        Dim preTrR As New preTreatmentRecord
        Dim i As Integer = 0
        Dim seq As Integer = 0
        Dim inputTxt As String = ""

        For i = 1 To UBound(trR)

            ' Rows without a ysCode are skipped before seq advances.
            If Trim(trR(i).ysCode) = "" Then Continue For

            ' This is a string comparison: blank, '0' and anything that sorts before '1' become
            ' '0'. The change is written back into the caller's array, so the normalised Gu
            ' remains after the call.
            If Trim(trR(i).Gu) < "1" Then
                trR(i).Gu = "0"
            End If

            ' Only these Gu values are written, and only they advance seq. The match is
            ' case-sensitive on the trimmed value, so 'a' is skipped here although the mapping
            ' functions accept it.
            Select Case Trim(trR(i).Gu)
                Case "0", "3", "A", "B", "D", "E"
                    seq += 1
                    preTrR.Initialize()

                    With preTrR
                        .Gubun = "C"
                        .Seq = seq
                        .Yakgu = preCheckYakguSeek(trR(i).Yakgu, trR(i).Gu)
                        .ysCode = trR(i).ysCode
                        .yCode = trR(i).yCode
                        ' With ysCode known to be non-blank, this fallback means a written line
                        ' never has a blank yCode.
                        If Trim(.yCode) = "" Then
                            .yCode = .ysCode
                        End If
                        ' The output codes come from ehCode and emCode, while the InOut and
                        ' Tewonyak tests below read trR(i).hCode, so the two can differ.
                        .hCode = trR(i).ehCode
                        .mCode = trR(i).emCode
                        .Danga = trR(i).baseDanga
                        .Ilto = trR(i).Ilto
                        .Ilsu = trR(i).Chongto
                        .hToyak = trR(i).hToyak
                        ' 'O' only when hCode is '03' or '04', Yakgu sorts after '2' as text, and
                        ' Wecode is blank; every other combination gives 'I'. Example: hCode '03',
                        ' Yakgu '3', Wecode '' gives 'O', while Wecode '1' gives 'I'.
                        If Trim(trR(i).hCode) = "03" Or Trim(trR(i).hCode) = "04" Then
                            If Trim(trR(i).Yakgu) > "2" Then
                                If Trim(trR(i).Wecode) = "" Then
                                    .InOut = "O"
                                Else
                                    .InOut = "I"
                                End If
                            Else
                                .InOut = "I"
                            End If
                        Else
                            .InOut = "I"
                        End If


                        ' IsNumeric('') is False, so a blank or non-numeric Wecode leaves Yewe as
                        ' the empty string Initialize set.
                        If IsNumeric(trR(i).Wecode) Then
                            .Yewe = trR(i).Wecode
                        End If
                        ' 'D' for hCode '03' or '04' with tewonYak '1'; 'S' for hCode '08' with
                        ' Yakgu sorting before '3' and Yongbup 's' or 'S'; otherwise it stays
                        ' empty.
                        If Trim(trR(i).hCode) = "03" Or Trim(trR(i).hCode) = "04" Then
                            If Trim(trR(i).tewonYak) = "1" Then
                                .Tewonyak = "D"
                            End If
                        ElseIf Trim(trR(i).hCode) = "08" Then
                            If Trim(trR(i).Yakgu) < "3" Then
                                If UCase(trR(i).Yongbup) = "S" Then
                                    .Tewonyak = "S"
                                End If
                            End If
                        End If

                        ' Gu is recoded only after preCheckYakguSeek has read the raw value above,
                        ' so the two calls see the same input.
                        .Gu = preCheckGuSeek(trR(i).Gu)

                        ' trustYN becomes 'Y' only when dpGubun is '04' and a dpCode is present;
                        ' otherwise it stays empty.
                        If Trim(trR(i).dpGubun) = "04" Then
                            If Trim(trR(i).dpCode) <> "" Then
                                .trustYN = "Y"
                            End If
                        End If

                        ' Numbers are written by CStr with no padding. Example: Gu '0', Yakgu '3',
                        ' ysCode 'Y' with a blank yCode, ehCode '03', emCode '01', baseDanga 100,
                        ' Ilto 1, Chongto 3, hToyak 1, hCode '01' and a blank Wecode give
                        ' 'C|1|3|Y|03|01|100|1|3|1|I|||1|'.
                        inputTxt = .Gubun & "|" & CStr(.Seq) & "|" & .Yakgu & "|" & .yCode & "|" & .hCode & "|" & .mCode & "|" & CStr(.Danga) & "|" & CStr(.Ilto) & "|" & CStr(.Ilsu) & "|" & CStr(.hToyak) & "|" & .InOut & "|" & .Yewe & "|" & .Tewonyak & "|" & .Gu & "|" & .trustYN
                        trL.Add(inputTxt)
                    End With
            End Select

        Next
    End Sub


    ''' <summary>
    ''' Same selection and skGubun rule as preDiseaseSetting, but the line is '2|skCode|skGubun'
    ''' with no sequence field; the first example code becomes '2|J001|1'.
    ''' </summary>
    Public Sub smartDiseaseSetting(ByVal dsL As List(Of String), ByVal dsR() As diseaseRecord)
        Dim preDsR As New smartCheckDiseaseRecord
        Dim i As Integer = 0
        Dim seq As Integer = 0
        Dim inputTxt As String = ""

        For i = 1 To UBound(dsR)
            If Trim(dsR(i).skCode) = "" Then Continue For

            seq += 1
            preDsR.Initialize()

            With preDsR
                .Gubun = "2"
                .skCode = Replace(dsR(i).skCode, ".", "")
                If seq = 1 Then
                    .skGubun = "1"
                Else
                    .skGubun = If(Trim(dsR(i).skGubun) = "3", "3", "2")
                End If
                inputTxt = .Gubun & "|" & .skCode & "|" & .skGubun
                dsL.Add(inputTxt)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Appends one 12-field '3' line per treatment row with a ysCode and an accepted Gu. Unlike
    ''' preTreatmentSetting, the numbers are fixed-width text, and the codes are joined into hmCode.
    ''' Gu is normalised in the caller's array here too.
    ''' </summary>
    Public Sub smartTreatmentSetting(ByVal trL As List(Of String), ByVal trR() As treatmentRecord)
        Dim preTrR As New smartCheckTreatmentRecord
        Dim i As Integer = 0
        Dim seq As Integer = 0
        Dim inputTxt As String = ""

        For i = 1 To UBound(trR)

            If Trim(trR(i).ysCode) = "" Then Continue For

            If Trim(trR(i).Gu) < "1" Then
                trR(i).Gu = "0"
            End If

            Select Case Trim(trR(i).Gu)
                ' Unlike preTreatmentSetting, Gu '5' is written here as well, and
                ' preCheckYakguSeek turns its Yakgu into 'X'.
                Case "0", "3", "5", "A", "B", "D", "E"
                    seq += 1
                    preTrR.Initialize()

                    With preTrR
                        .Gubun = "3"
                        ' Zero-padded to four digits: seq 1 gives '0001'. From 10000 on, the field
                        ' grows to five digits.
                        .lineNO = Format(seq, "0000")
                        .hCode = trR(i).ehCode
                        .mCode = trR(i).emCode
                        ' The branch tests below read the first two characters of this join; they
                        ' are hCode's own when hCode has at least two characters.
                        .hmCode = .hCode & .mCode
                        .Yakgu = preCheckYakguSeek(trR(i).Yakgu, trR(i).Gu)
                        .ysCode = trR(i).ysCode
                        .yCode = trR(i).yCode
                        If Trim(.yCode) = "" Then
                            .yCode = .ysCode
                        End If

                        ' For '03' or '04' lines whose mapped Yakgu is '3', Ilto takes Haesu and
                        ' hToyak takes the row's own value. Every other line takes Ilto and a
                        ' fixed hToyak.
                        Select Case Left(.hmCode, 2)
                            Case "03", "04"
                                If Trim(.Yakgu) = "3" Then
                                    ' Format, then remove the dot: Haesu 1.5 formats as '00001.50'
                                    ' and is written '0000150', seven digits with two implied
                                    ' decimals.
                                    .Ilto = Replace(Format(trR(i).Haesu, "00000.00"), ".", "")
                                    ' hToyak 0.5 becomes '00000.5000' and then '000005000', nine
                                    ' digits with four implied decimals.
                                    .hToyak = Replace(Format(trR(i).hToyak, "00000.0000"), ".", "")
                                Else
                                    .Ilto = Replace(Format(trR(i).Ilto, "00000.00"), ".", "")
                                    ' '000010000' is what the same formatting gives for 1, so
                                    ' these lines are written with an hToyak of 1.
                                    .hToyak = "000010000"
                                End If
                            Case Else
                                .Ilto = Replace(Format(trR(i).Ilto, "00000.00"), ".", "")
                                .hToyak = "000010000"
                        End Select

                        ' The '000' pattern has no decimal point, so Chongto 7 gives '007' and 2.6
                        ' rounds to '003'; the Replace finds nothing to remove.
                        .Chonto = Replace(Format(trR(i).Chongto, "000"), ".", "")

                        .Ymd = Trim(trR(i).Fymd)

                        .Wecode = "1"
                        ' '2' only for '03' or '04' lines whose mapped Yakgu is '3' and whose
                        ' source Wecode is blank. Because Gu '5' maps Yakgu to 'X', those rows
                        ' always get '1'.
                        If (Left(.hmCode, 2) = "03" Or Left(.hmCode, 2) = "04") And Trim(.Yakgu) = "3" And Trim(trR(i).Wecode) = "" Then .Wecode = "2"
                        ' Keeps at most five characters of the extend code; a shorter code is kept
                        ' whole.
                        .exCode = Left(trR(i).extendCode, 5)

                        ' hCode and mCode are not written on their own; they appear only inside
                        ' hmCode.
                        inputTxt = .Gubun & "|" & .lineNO & "|" & .hmCode & "|" & .Yakgu & "|" & .yCode & "|" & .ysCode & "|" & .Ilto & "|" & .Chonto & "|" & .hToyak & "|" & .Ymd & "|" & .Wecode & "|" & .exCode
                        trL.Add(inputTxt)
                    End With
            End Select

        Next
    End Sub


    ''' <summary>
    ''' Copies one jc_ row into an sjcStructure. Appending "" turns a DBNull text column into an
    ''' empty string before Trim.
    ''' </summary>
    Public Function jcReadFromDr(ByVal tdR As DataRow, ByVal ojrS As sjrStructure) As sjcStructure
        Dim sjcS As New sjcStructure

        With sjcS
            .Initialize()

            ' jc_jrauto, jc_dup and jc_jydup are assigned as they come from the row, without the &
            ' "" step the text columns get.
            .jrAuto = tdR.Item("jc_jrauto")
            .Saup = Trim(tdR.Item("jc_saup") & "")
            .Weibgu = Trim(tdR.Item("jc_weibgu") & "")
            .Chart = Trim(tdR.Item("jc_chart") & "")
            .Yuhyung = Trim(tdR.Item("jc_yuhyung") & "")
            .Jinchal = Trim(tdR.Item("jc_jinchal") & "")

            ' Dept comes from ojrS, not from the row.
            .Dept = ojrS.Dept

            .Ymd = Trim(tdR.Item("jc_ymd") & "")
            .Dup = tdR.Item("jc_dup")
            .chGubun = Trim(tdR.Item("jc_chgubun") & "")
            .spGubun = Trim(tdR.Item("jc_spgubun") & "")
            .spCode = Trim(tdR.Item("jc_spcode") & "")
            .ysCode = Trim(tdR.Item("jc_yscode") & "")
            .jyDup = tdR.Item("jc_jydup")
            .Chamgo = Trim(tdR.Item("jc_chamgo") & "")

            .inUser = Trim(tdR.Item("jc_username") & "")
            .inDate = Trim(tdR.Item("jc_indate") & "")
            .Etc1 = Trim(tdR.Item("jc_etc1") & "")
            .Etc2 = Trim(tdR.Item("jc_etc2") & "")
            .Etc3 = Trim(tdR.Item("jc_etc3") & "")
            .Etc4 = Trim(tdR.Item("jc_etc4") & "")
            .Etc5 = Trim(tdR.Item("jc_etc5") & "")
        End With

        Return sjcS
    End Function


    ''' <summary>
    ''' Copies one kb_ row into an skbStructure, using the same rules: text columns go through &amp;
    ''' "" and Trim, and Dept comes from ojrS.
    ''' </summary>
    Public Function kbReadFromDr(ByVal tdR As DataRow, ByVal ojrS As sjrStructure) As skbStructure
        Dim skbS As New skbStructure

        With skbS
            .Initialize()

            .jrAuto = tdR.Item("kb_jrauto")
            .Saup = Trim(tdR.Item("kb_saup") & "")
            .Weibgu = Trim(tdR.Item("kb_weibgu") & "")
            .Chart = Trim(tdR.Item("kb_chart") & "")
            .Yuhyung = Trim(tdR.Item("kb_yuhyung") & "")
            .Jinchal = Trim(tdR.Item("kb_jinchal") & "")
            .Dept = ojrS.Dept
            .Ymd = Trim(tdR.Item("kb_ymd") & "")
            ' kb_gyobu, kb_gigan and kb_chongto are assigned raw, without the & "" step.
            .Gyobu = tdR.Item("kb_gyobu")
            .Gigan = tdR.Item("kb_gigan")
            .Chongto = tdR.Item("kb_chongto")

            .inDate = Trim(tdR.Item("kb_indate") & "")
            .inUser = Trim(tdR.Item("kb_username") & "")

            .Etc1 = Trim(tdR.Item("kb_etc1") & "")
            .Etc2 = Trim(tdR.Item("kb_etc2") & "")
            .Etc3 = Trim(tdR.Item("kb_etc3") & "")
            .Etc4 = Trim(tdR.Item("kb_etc4") & "")
            .Etc5 = Trim(tdR.Item("kb_etc5") & "")
        End With

        Return skbS
    End Function


    ''' <summary>
    ''' Builds the admission-level header saved to rvinlist, taking admission data from itR and
    ''' patient details from wjR. simsaStructureSetting calls it only for Weibgu '1'.
    ''' </summary>
    Public Function rvilStructureSetting(ByVal itR As ittRecord, ByVal wjR As wjtRecord) As rvInListStructure
        Dim rvilS As New rvInListStructure

        With rvilS
            ' Auto 0 leaves the insert-or-update choice to rvilTableInsert, which looks the row up
            ' by its key.
            .Auto = 0
            .Saup = itR.Saup
            .Chart = itR.Chart
            .Yuhyung = itR.Yuhyung
            .FIbymd = itR.FIbymd
            .Ibymd = itR.Ibymd
            ' Teymd and teTime take itTeymd and itTeTime, whereas clRecordSetting takes itR.Teymd.
            .Teymd = itR.itTeymd
            .Startymd = itR.Startymd
            .Endymd = itR.Endymd
            .ibTime = itR.Ibtime
            .teTime = itR.itTeTime
            .Gubun = itR.Gubun
            .Jabo = itR.Jaboyn
            .Dept = itR.Kwamok
            .Jinchal = itR.Jinchal
            .bsCode = itR.Bscode
            .Chojae = itR.Chojae
            .Gongsang = itR.Gongsang
            .Jongbl = itR.Jongbl
            .ibYuhyung = itR.IbYuhyung
            .teYuhyuhg = itR.TeYuhyung
            .sjHuhyu = itR.sjHuhyu
            .sjGubun = itR.sanjaeGubun
            .sjTending = itR.sjTending
            .ibIndex = ""
            .ibIndex2 = ""
            .ibGubun = itR.ibGubun
            .teGubun = itR.teGubun
            .prevIlsu = itR.prevIlsu
            .prevKumak = itR.sangKumak
            .wIbymd = itR.wdrgFirstDate
            .fwIbymd = itR.fwIbymd
            .wYKiho = itR.wYKiho
            .Result = itR.Result
            .highRisk = itR.highRisk
            .lDrg = itR.LDRG
            .ldrgIndex = itR.LDRGGubun
            .spyGubun = itR.spyGubun
            .spyIng = itR.LDRGEnd
            .vCode = itR.vCode
            .Restrict = itR.Restrict
            .dpCode = itR.dpCode
            .sangKumak = itR.DaebulKumak
            ' Val turns the text day count into a number; text that does not start with digits
            ' gives 0.
            .toyakIlsu = Val(itR.Toyakilsu)
            .Suname = wjR.Suname
            .Sex = wjR.Sex
            .birthDay = wjR.BirthDay
            .ibwonIlsu = itR.Ibwonilsu
            .icuIlsu = itR.Icuilsu
            .isoIlsu = itR.Isoilsu
            .ldrgIlsu = itR.LDRGIlsu
            .wdrgIlsu = itR.wDrgIlsu
            .saupKiho = wjR.SaupKiho
            ' Reads .saupKiho, so it must stay after the line that sets it. Each call costs one
            ' lookup on myCon.
            .saupMyung = SaupkihoNameSeek2(myCon, .saupKiho, "")
            .JungNO = wjR.Jungno
            .sisulKiho = wjR.SisulKiho
            .jaboKiho = wjR.jaboKiho
            .acceptNO = wjR.acceptNO
            .vouchNO = wjR.vouchNO
            .ibLoad = itR.Ibload
            .doLoad = itR.Doload

            ' Audit and spare columns start blank; the insert and update statements supply the
            ' user and timestamps in SQL.
            .Dc = ""
            .inUser = ""
            .upUser = ""
            .dcUser = ""
            .inDate = ""
            .upDate = ""
            .dcDate = ""
            .Etc1 = ""
            .Etc2 = ""
            .Etc3 = ""
            .Etc4 = ""
            .Etc5 = ""
            .Etc6 = ""
            .Etc7 = ""
            .Etc8 = ""
            .Etc9 = ""
            .Etc10 = ""

        End With

        Return rvilS
    End Function


    ''' <summary>
    ''' Builds one day's header for rvlist. Reception data comes from jrR, the insurance numbers
    ''' jaboKiho, acceptNO, vouchNO and bohunNO from wjR, and the admission span from itR. The four
    ''' child builders then copy their key columns from the result.
    ''' </summary>
    Public Function rvlStructureSetting(ByVal jrR As jrRecord, ByVal wjR As wjtRecord, ByVal itR As ittRecord, ByVal tHanbang As Boolean) As rvListStructure
        Dim rvlS As New rvListStructure

        With rvlS
            .Initialize()

            .Auto = 0
            .rilAuto = 0
            .Saup = jrR.Saup
            .Weibgu = jrR.Weibgu
            .Chart = jrR.Chart
            .Yuhyung = jrR.Yuhyung
            .Jinchal = jrR.Jinchal
            .Dept = jrR.Kwamok
            .Ymd = jrR.Ymd
            .Chojae = jrR.Chojae
            .examIndex = jrR.examIndex
            .rvIndex = ""
            .ackGubun = ""
            .Jy = ""
            .Yewe = jrR.Yewe
            .Time = jrR.Time
            .Suname = jrR.Suname
            .Jumin = jrR.Jumin
            .Sex = jrR.Sex
            .birthDay = jrR.birthDay
            .piboName = jrR.Piboname
            .Pregnant = jrR.Gongje
            .Gongsang = jrR.Gongsang
            .Jongbl = jrR.Jongbl
            .saupKiho = jrR.SaupKiho
            ' Needs .saupKiho to be set above; it also costs one lookup on myCon.
            .saupMyung = SaupkihoNameSeek2(myCon, .saupKiho, "")
            .JungNO = jrR.Jungno
            .sisulKiho = jrR.SisulKiho
            .jaboKiho = wjR.jaboKiho
            .acceptNO = wjR.acceptNO
            .vouchNO = wjR.vouchNO
            .sjHuhyu = jrR.sjHuhyu
            .sjGubun = jrR.sjGubun
            .sjTending = itR.sjTending
            .bohunGubun = jrR.bohunGubun
            .bohunNO = wjR.bohunNO
            .inJinchal = jrR.docJinchal
            .docKind = jrR.docKind
            .docMeonheo = jrR.docMeonheo

            ' Only Weibgu '2' gets a Week. Val and the '0000-00-00' pattern put dashes after the
            ' fourth and sixth digits of an eight-digit Ymd before weekOfMonthFromDate reads it.
            .Week = If(Trim(.Weibgu) = "2", weekOfMonthFromDate(Format(Val(.Ymd), "0000-00-00")), "")
            .FIbymd = itR.FIbymd
            .Ibymd = itR.Ibymd
            .Teymd = itR.itTeymd
            .Startymd = itR.Startymd
            .Endymd = itR.Endymd
            .Jabo = itR.Jaboyn
            .itJinchal = itR.Jinchal
            .bsCode = itR.Bscode
            ' The Hanbang flag set here is later read by rvpStructureSetting and
            ' rvtStructureSetting, which pass it to YongbupNameSeek.
            .Hanbang = If(tHanbang, "Y", "")
            ' Dc is '0' here while rvilStructureSetting leaves it blank; the insert statements
            ' write '0' either way.
            .Dc = "0"
            .inUser = ""
            .upUser = ""
            .dcUser = ""
            .inDate = ""
            .upDate = ""
            .dcDate = ""
            .Etc1 = ""
            .Etc2 = ""
            .Etc3 = ""
            .Etc4 = ""
            .Etc5 = ""
            .Etc6 = ""
            .Etc7 = ""
            .Etc8 = ""
            .Etc9 = ""
            .Etc10 = ""
        End With

        Return rvlS
    End Function
    ''' <summary>
    ''' Builds one rvdis row per entry of dsR, with the key columns copied from the day header orvlR
    ''' and the rest from the diagnosis. rlAuto stays 0 until reivewDateInsert sets it.
    ''' </summary>
    Public Function rvdStructureSetting(ByVal orvlR As rvListStructure, ByVal dsR() As diseaseRecord, ByVal itR As ittRecord) As rvDisStructure()
        Dim rvdS() As rvDisStructure = Nothing
        Dim i As Integer = 0

        ' Starts with a one-element array, so the result is never Nothing; with no diagnoses the
        ' caller gets only slot 0.
        ReDim Preserve rvdS(0)

        For i = 1 To UBound(dsR)
            ' Grows by one on each pass, so the result's upper bound equals UBound(dsR).
            ReDim Preserve rvdS(i)
            rvdS(i).Initialize()

            With rvdS(i)
                .Auto = 0
                .rlAuto = 0
                .Saup = orvlR.Saup
                .Weibgu = orvlR.Weibgu
                .Chart = orvlR.Chart
                .Yuhyung = orvlR.Yuhyung
                .Jinchal = orvlR.Jinchal
                .Dept = orvlR.Dept
                .Ymd = orvlR.Ymd
                .rvIndex = ""
                ' Seq is the source index. Unlike preDiseaseSetting, blank codes are not skipped,
                ' so a blank code still gets a row and a number.
                .Seq = i
                .skCode = dsR(i).skCode
                .korName = dsR(i).skMyung
                .engName = dsR(i).engMyung
                .Kwamok = dsR(i).Kwamok
                .Symd = dsR(i).Symd
                .Part = dsR(i).Part
                .Sanghae = dsR(i).Sanghae
                .specialCode = dsR(i).specialCode
                .Result = dsR(i).Result
                .docKind = dsR(i).docKind
                .docMeonheo = dsR(i).docMeonheo
                .skGubun = dsR(i).skGubun
                .skSex = ""
                .skDrg = ""
                .drgGubun = ""
                .Imperfect = ""
                .notMain = ""
                .ibLoad = itR.Ibload
                .doLoad = itR.Doload
                .Mansung = ""
                .Jungji = ""
                .Dc = ""
                .inUser = ""
                .upUser = ""
                .dcUser = ""
                .inDate = ""
                .upDate = ""
                .dcDate = ""
                .Etc1 = ""
                .Etc2 = ""
                .Etc3 = ""
                .Etc4 = ""
                .Etc5 = ""
                .Etc6 = ""
                .Etc7 = ""
                .Etc8 = ""
                .Etc9 = ""
                .Etc10 = ""
            End With
        Next

        Return rvdS
    End Function
    ''' <summary>
    ''' Builds one rvref row per entry of jcR, with the key columns from orvlR. The array shape
    ''' matches rvdStructureSetting: slot 0 is unused and the upper bound equals UBound(jcR).
    ''' </summary>
    Public Function rvrStructureSetting(ByVal orvlR As rvListStructure, ByVal jcR() As jcRecord) As rvRefStructure()
        Dim rvrS() As rvRefStructure = Nothing
        Dim i As Integer = 0

        ReDim Preserve rvrS(0)

        For i = 1 To UBound(jcR)
            ReDim Preserve rvrS(i)

            rvrS(i).Initialize()

            With rvrS(i)
                .Auto = 0
                .rlAuto = 0
                .Saup = orvlR.Saup
                .Weibgu = orvlR.Weibgu
                .Chart = orvlR.Chart
                .Yuhyung = orvlR.Yuhyung
                .Jinchal = orvlR.Jinchal
                .Dept = orvlR.Dept
                .Ymd = orvlR.Ymd
                .rvIndex = ""
                .Seq = i
                .spGubun = jcR(i).spGubun
                .spCode = jcR(i).spCode
                .ysCode = jcR(i).ysCode
                .ysMyung = ""
                ' ysSeq carries jcR(i).jyDup; ysMyung and Gyobu stay blank.
                .ysSeq = jcR(i).jyDup
                .Chamgo = jcR(i).Chamgo
                .Gyobu = ""
                .Dc = ""
                .inUser = ""
                .upUser = ""
                .dcUser = ""
                .inDate = ""
                .upDate = ""
                .dcDate = ""
                .Etc1 = ""
                .Etc2 = ""
                .Etc3 = ""
                .Etc4 = ""
                .Etc5 = ""
                .Etc6 = ""
                .Etc7 = ""
                .Etc8 = ""
                .Etc9 = ""
                .Etc10 = ""
            End With
        Next

        Return rvrS
    End Function

    ''' <summary>
    ''' Pairs each kbR entry with every jyR entry of the same Gyobu and emits one row per pair. j
    ''' counts all pairs, so Seq runs on across groups. Example: kbR Gyobu 1 and 2 with jyR Gyobu 1,
    ''' 1, 2 give three rows with Seq 1, 2, 3. A jyR entry that matches no kbR entry produces
    ''' nothing, and two kbR entries sharing a Gyobu each pick up the same jyR entries.
    ''' </summary>
    Public Function rvpStructureSetting(ByVal orvlR As rvListStructure, ByVal kbR() As kbRecord, ByVal jyR() As jyRecord) As rvPrStructure()
        Dim rvpS() As rvPrStructure = Nothing
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0

        ReDim Preserve rvpS(0)

        For i = 1 To UBound(kbR)

            For k = 1 To UBound(jyR)
                ' The array grows only on a match, so Initialize and the field copies below always
                ' target the slot just added.
                If kbR(i).Gyobu = jyR(k).Gyobu Then
                    j += 1
                    ReDim Preserve rvpS(j)
                Else
                    Continue For
                End If

                rvpS(j).Initialize()

                With rvpS(j)
                    .Auto = 0
                    .rlAuto = 0
                    .Saup = orvlR.Saup
                    .Weibgu = orvlR.Weibgu
                    .Chart = orvlR.Chart
                    .Yuhyung = orvlR.Yuhyung
                    .Jinchal = orvlR.Jinchal
                    .Dept = orvlR.Dept
                    .Ymd = orvlR.Ymd
                    .rvIndex = ""
                    .Gyobu = kbR(i).Gyobu
                    .Seq = j
                    .Gigan = kbR(i).Gigan
                    .Days = kbR(i).Chongto
                    .jojeHaesu = kbR(i).JojeHaesu
                    .ysCode = jyR(k).ysCode
                    .yCode = jyR(k).yCode
                    .ysMyung = jyR(k).Myung
                    .Yakgu = jyR(k).Yakgu
                    .hToyak = jyR(k).Htoyak
                    .Ilto = jyR(k).Ilto
                    .Haesu = jyR(k).Haesu
                    .Chongto = jyR(k).Chongto
                    .Yongbup = jyR(k).Yongbup
                    ' Looks up the usage name from the prescription's hCode, Yongbup and Wecode,
                    ' plus the header's Hanbang flag.
                    .yongbupName = YongbupNameSeek(myCon, jyR(k).hCode, jyR(k).Yongbup, jyR(k).Wecode, UCase(orvlR.Hanbang) = "Y")
                    .Gu = jyR(k).Gu
                    ' bonGubun: Gu '2' gives 'W'; Gu '3' gives 'V' or 'U' by the test below; A, B,
                    ' D and E copy Gu as stored, so a lower-case letter stays lower-case; anything
                    ' else is blank.
                    Select Case UCase(.Gu)
                        Case "2"
                            .bonGubun = "W"
                        Case "3"
                            ' 'V' when WSREC.EdiDir sorts before '082' as text, or when Gongsang
                            ' is '4' or '7' and Jy27 is not '1'; otherwise 'U'. Example: EdiDir
                            ' '081' gives 'V', while EdiDir '082' with Gongsang '1' gives 'U'.
                            If UCase(WSREC.EdiDir) < "082" Or ((Trim(orvlR.Gongsang) = "4" Or Trim(orvlR.Gongsang) = "7") And Trim(jyR(k).Jy27) <> "1") Then
                                .bonGubun = "V"
                            Else
                                .bonGubun = "U"
                            End If
                        Case "A", "B", "D", "E"
                            .bonGubun = .Gu
                        Case Else
                            .bonGubun = ""
                    End Select
                    .Dc = ""
                    .inUser = ""
                    .upUser = ""
                    .dcUser = ""
                    .inDate = ""
                    .upDate = ""
                    .dcDate = ""
                    .Etc1 = ""
                    .Etc2 = ""
                    .Etc3 = ""
                    .Etc4 = ""
                    .Etc5 = ""
                    .Etc6 = ""
                    .Etc7 = ""
                    .Etc8 = ""
                    .Etc9 = ""
                    .Etc10 = ""
                End With
            Next
        Next

        Return rvpS
    End Function


    ''' <summary>
    ''' Builds one row for each treatment whose Gyobu is 0, with the key columns from orvlR and the
    ''' amounts and codes copied from the treatment.
    ''' </summary>
    Public Function rvtStructureSetting(ByVal orvlR As rvListStructure, ByVal trR() As treatmentRecord, ByVal clsCalculate As Object) As rvTrStructure()
        Dim rvtS() As rvTrStructure = Nothing
        Dim i As Integer = 0
        Dim j As Integer = 0

        ReDim Preserve rvtS(0)

        For i = 1 To UBound(trR)
            ' Rows with a non-zero Gyobu are left out. j counts only the kept rows, so Seq and
            ' odrSeq run 1, 2, 3 without gaps.
            If trR(i).Gyobu = 0 Then
                j += 1

                ReDim Preserve rvtS(j)
                rvtS(j).Initialize()

                With rvtS(j)
                    .Auto = 0
                    .rlAuto = 0
                    .Saup = orvlR.Saup
                    .Weibgu = orvlR.Weibgu
                    .Chart = orvlR.Chart
                    .Yuhyung = orvlR.Yuhyung
                    .Jinchal = orvlR.Jinchal
                    .Dept = orvlR.Dept
                    .Ymd = orvlR.Ymd
                    .rvIndex = ""
                    .Seq = j
                    .odrSeq = j
                    ' The Boolean autoSuga is stored as '1' or '0'.
                    .autoSuga = If(trR(i).autoSuga, "1", "0")
                    .ysCode = trR(i).ysCode
                    .yCode = trR(i).yCode
                    .ysMyung = trR(i).ysMyung
                    .Gu = trR(i).Gu
                    .weCode = trR(i).Wecode
                    .hToyak = trR(i).hToyak
                    .Ilto = trR(i).Ilto
                    .Haesu = trR(i).Haesu
                    .Chongto = trR(i).Chongto
                    .Yongbup = trR(i).Yongbup
                    ' Uses the treatment's ohCode and the header's Hanbang flag, whereas
                    ' rvpStructureSetting passes the prescription's hCode.
                    .yongbupName = YongbupNameSeek(myCon, trR(i).ohCode, trR(i).Yongbup, trR(i).Wecode, UCase(orvlR.Hanbang) = "Y")
                    .Chamgo = trR(i).Chamgo
                    .Extend = trR(i).extendCode
                    .dpGubun = trR(i).dpGubun
                    .dpCode = trR(i).dpCode
                    .dpYoyangkiho = trR(i).dpYoyangkiho
                    .changeDate = trR(i).Ymd
                    .Jumsu = 0
                    .jumsuPerDanga = 0
                    .Danga = trR(i).Danga
                    .gasanDanga = trR(i).gasanKumak
                    .Tejang = trR(i).Tejang
                    .Kumak = trR(i).Kumak
                    .Kumak1 = trR(i).Kumak1
                    .Kumak2 = trR(i).Kumak2
                    .bonKumak = trR(i).bonKumak
                    .chungKumak = trR(i).chungKumak
                    .allKumak = trR(i).allKumak
                    .selectKumak = trR(i).selectKumak
                    .bigupKumak = trR(i).bigupKumak
                    .hCode = trR(i).hCode
                    .mCode = trR(i).mCode
                    .ohCode = trR(i).ohCode
                    .omCode = trR(i).omCode
                    .ehCode = trR(i).ehCode
                    .emCode = trR(i).emCode
                    .shCode = trR(i).shCode
                    .smCode = trR(i).smCode
                    .inJinchal = trR(i).oJinchal
                    .docKind = trR(i).docKind
                    .docMeonheo = trR(i).docMeonheo
                    .Jkymd = trR(i).Jkymd
                    .Yakgu = trR(i).Yakgu
                    .Gasan = trR(i).Gasan
                    .Junyong = trR(i).docKind
                    .Sungbun = trR(i).Sungbun
                    .notJumsu = trR(i).NotJumsu
                    .notLDrg = trR(i).LTCDRG
                    .notWDrg = trR(i).notWDRG
                    .notDrg = trR(i).drgNotItem
                    .notTusuk = trR(i).hemoNot
                    .Amp = trR(i).Amp
                    .originIlto = trR(i).originIlto
                    .restIlto = trR(i).restIlto
                    .Dc = ""
                    .inUser = ""
                    .upUser = ""
                    .dcUser = ""
                    .inDate = ""
                    .upDate = ""
                    .dcDate = ""
                    .Etc1 = ""
                    .Etc2 = ""
                    .Etc3 = ""
                    .Etc4 = ""
                    .Etc5 = ""
                    .Etc6 = ""
                    .Etc7 = ""
                    .Etc8 = ""
                    .Etc9 = ""
                    .Etc10 = ""
                End With
            End If
        Next

        Return rvtS
    End Function

    ''' <summary>
    ''' Appends one day to rvcS, which is passed ByRef: it grows rvcS.rvdS by one slot and fills it
    ''' with the day header and its four child arrays. For Weibgu '1' it also rebuilds the admission
    ''' header, so the values from the last call are the ones kept. rvcS.rvdS must already be an
    ''' array, because UBound is taken on it.
    ''' </summary>
    Public Function simsaStructureSetting(ByRef rvcS As rvCalculateStructure, ByVal adR As calculateDateRecord, ByVal clsCalculate As Object) As Boolean
        Dim i As Integer = 0

        ' An array holding only slot 0 has upper bound 0, so the first day lands at index 1.
        i = UBound(rvcS.rvdS)
        i += 1
        ReDim Preserve rvcS.rvdS(i)

        If Trim(rvcS.rvslS.Weibgu) = "1" Then
            rvcS.rvilS = rvilStructureSetting(rvcS.itR, rvcS.wjR)
        End If

        ' The header is built first because the four builders below copy their key columns from
        ' it.
        rvcS.rvdS(i).rvlS = rvlStructureSetting(adR.jrR, rvcS.wjR, rvcS.itR, adR.swR.Hanbang)
        rvcS.rvdS(i).rvdS = rvdStructureSetting(rvcS.rvdS(i).rvlS, adR.dsR, rvcS.itR)
        rvcS.rvdS(i).rvrS = rvrStructureSetting(rvcS.rvdS(i).rvlS, adR.jcR)
        rvcS.rvdS(i).rvpS = rvpStructureSetting(rvcS.rvdS(i).rvlS, adR.kbR, adR.jyR)
        rvcS.rvdS(i).rvtS = rvtStructureSetting(rvcS.rvdS(i).rvlS, adR.trR, clsCalculate)

        ' There is no path that returns False.
        Return True
    End Function

    ''' <summary>
    ''' Returns the id of an active rvinlist row matching all seven key values, or 0 when none
    ''' exists; rvilTableInsert reads 0 as the signal to insert.
    ''' </summary>
    Public Function rvilAutoSeek(ByVal Saup As String, ByVal Chart As String, ByVal Ibymd As String, ByVal Yuhyung As String, ByVal Startymd As String, Jabo As String, ByVal vCode As String) As Double
        Dim readQuery As String
        Dim ditR As DataTable

        ' ril_dc < '1' compares text, so '0' and '' count as active while rows marked '2' are
        ' ignored.
        readQuery = " SELECT ril_auto FROM rvinlist
                WHERE ril_saup = '" & SqlEsc(Saup) & "' 
                AND ril_chart = '" & SqlEsc(Chart) & "'
                AND ril_ibymd = '" & SqlEsc(Ibymd) & "'
                AND ril_yuhyung = '" & SqlEsc(Yuhyung) & "'
                AND ril_startymd = '" & SqlEsc(Startymd) & "'
                AND ril_jabo = '" & SqlEsc(Jabo) & "'
                AND ril_vcode = '" & SqlEsc(vCode) & "'
                AND ril_dc < '1' "

        ditR = My_SELECT(myCon, readQuery, "review")

        If ditR.Rows.Count < 1 Then
            rvilAutoSeek = 0
        Else
            ' With no ORDER BY, when several rows match, the id is taken from whichever row the
            ' server returns first.
            rvilAutoSeek = ditR.Rows(0).Item("ril_auto")
        End If

        ditR.Dispose()
        ditR = Nothing
    End Function


    ''' <summary>
    ''' Returns the id of an active rvlist day header under admission id rilAuto that matches all
    ''' eight other key values, or 0 when none exists.
    ''' </summary>
    Public Function rvlAutoSeek(ByVal rilAuto As Double, ByVal Saup As String, ByVal Weibgu As String, ByVal Chart As String, ByVal Yuhyung As String,
        ByVal Jinchal As String, ByVal Dept As String, ByVal Ymd As String, ByVal rvIndex As String) As Double
        Dim readQuery As String
        Dim drvR As DataTable

        ' rilAuto is written unquoted as a number; the other key values are escaped and quoted as
        ' text.
        readQuery = " SELECT rl_auto FROM rvlist
                WHERE rl_rilauto = " & rilAuto & "
                AND rl_saup = '" & SqlEsc(Saup) & "' 
                AND rl_weibgu = '" & SqlEsc(Weibgu) & "'
                AND rl_chart = '" & SqlEsc(Chart) & "'
                AND rl_yuhyung = '" & SqlEsc(Yuhyung) & "'
                AND rl_jinchal = '" & SqlEsc(Jinchal) & "'
                AND rl_dept = '" & SqlEsc(Dept) & "'
                AND rl_ymd = '" & SqlEsc(Ymd) & "'
                AND rl_rvindex = '" & SqlEsc(rvIndex) & "'
                AND rl_dc < '1' "

        drvR = My_SELECT(myCon, readQuery, "review")

        If drvR.Rows.Count < 1 Then
            rvlAutoSeek = 0
        Else
            rvlAutoSeek = drvR.Rows(0).Item("rl_auto")
        End If

        drvR.Dispose()
        drvR = Nothing
    End Function


    ''' <summary>
    ''' Writes everything collected by simsaStructureSetting. The admission header goes first so its
    ''' id is known, then each day is written with its children. The method always returns True.
    ''' </summary>
    Public Function reviewTableInsert(ByVal rvcS As rvCalculateStructure) As Boolean
        Dim i As Integer = 0

        If Trim(rvcS.rvslS.Weibgu) = "1" Then
            ' rvilS is passed ByRef, so its Auto comes back holding the found or newly inserted
            ' id.
            rvilTableInsert(rvcS.rvilS, rvcS.rvslS)
        End If

        ' Each day header takes the admission row's id before it is written, so this loop must
        ' follow the call above. When Weibgu is not '1', each day takes whatever Auto rvilS
        ' already holds.
        For i = 1 To UBound(rvcS.rvdS)
            rvcS.rvdS(i).rvlS.rilAuto = rvcS.rvilS.Auto
            reivewDateInsert(rvcS.rvdS(i), rvcS.rvslS)
        Next

        Return True
    End Function


    ''' <summary>
    ''' Upserts the admission header. It looks the row up by key and updates it when found;
    ''' otherwise it inserts a new row and reads the new id back into orvilS.Auto.
    ''' </summary>
    Private Sub rvilTableInsert(ByRef orvilS As rvInListStructure, ByVal orvslS As rvSubjectListStructure)
        Dim inputQuery As String
        Dim tUserID As String = ""

        ' Auto is always refreshed from the database, so whatever value the structure held before
        ' is ignored.
        orvilS.Auto = rvilAutoSeek(orvilS.Saup, orvilS.Chart, orvilS.Ibymd, orvilS.Yuhyung, orvilS.Startymd, orvilS.Jabo, orvilS.vCode)

        If orvilS.Auto > 0 Then
            ' Update branch. saup, chart, yuhyung, ibymd, startymd, jabo and fibymd keep their
            ' stored values, as do dc and the insert audit columns; ril_vcode is rewritten with
            ' the value it was matched on. Only the update user and time are stamped.
            inputQuery = " UPDATE rvinlist SET
                        ril_teymd = '" & SqlEsc(orvilS.Teymd) & "', 
                        ril_endymd = '" & SqlEsc(orvilS.Endymd) & "', 
                        ril_ibtime = '" & SqlEsc(orvilS.ibTime) & "', 
                        ril_tetime = '" & SqlEsc(orvilS.teTime) & "',
                        ril_gubun = '" & SqlEsc(orvilS.Gubun) & "',
                        ril_dept = '" & SqlEsc(orvilS.Dept) & "',
                        ril_jinchal = '" & SqlEsc(orvilS.Jinchal) & "',
                        ril_bscode = '" & SqlEsc(orvilS.bsCode) & "',
                        ril_chojae = '" & SqlEsc(orvilS.Chojae) & "',
                        ril_gongsang = '" & SqlEsc(orvilS.Gongsang) & "',
                        ril_jongbl = '" & SqlEsc(orvilS.Jongbl) & "',
                        ril_ibyuhyung = '" & SqlEsc(orvilS.ibYuhyung) & "',
                        ril_teyuhyuhg = '" & SqlEsc(orvilS.teYuhyuhg) & "',
                        ril_sjhuhyu = '" & SqlEsc(orvilS.sjHuhyu) & "',
                        ril_sjgubun = '" & SqlEsc(orvilS.sjGubun) & "',
                        ril_sjtending = '" & SqlEsc(orvilS.sjTending) & "',
                        ril_ibindex = '" & SqlEsc(orvilS.ibIndex) & "',
                        ril_ibindex2 = '" & SqlEsc(orvilS.ibIndex2) & "',
                        ril_ibgubun = '" & SqlEsc(orvilS.ibGubun) & "',
                        ril_tegubun = '" & SqlEsc(orvilS.teGubun) & "',
                        ril_previlsu = " & orvilS.prevIlsu & ",
                        ril_prevkumak = " & orvilS.prevKumak & ",
                        ril_wibymd = '" & SqlEsc(orvilS.wIbymd) & "',
                        ril_fwibymd = '" & SqlEsc(orvilS.fwIbymd) & "',
                        ril_wykiho = '" & SqlEsc(orvilS.wYKiho) & "',
                        ril_result = '" & SqlEsc(orvilS.Result) & "',
                        ril_highrisk = '" & SqlEsc(orvilS.highRisk) & "',
                        ril_ldrg = '" & SqlEsc(orvilS.lDrg) & "',
                        ril_ldrgindex = '" & SqlEsc(orvilS.ldrgIndex) & "',
                        ril_spygubun = '" & SqlEsc(orvilS.spyGubun) & "',
                        ril_spying = '" & SqlEsc(orvilS.spyIng) & "',
                        ril_vcode = '" & SqlEsc(orvilS.vCode) & "',
                        ril_restrict = '" & SqlEsc(orvilS.Restrict) & "',
                        ril_dpcode = '" & SqlEsc(orvilS.dpCode) & "',
                        ril_sangkumak = " & orvilS.sangKumak & ",
                        ril_toyakilsu = " & orvilS.toyakIlsu & ",
                        ril_suname = '" & SqlEsc(orvilS.Suname) & "',
                        ril_sex = '" & SqlEsc(orvilS.Sex) & "',
                        ril_birthday = '" & SqlEsc(orvilS.birthDay) & "',
                        ril_ibwonilsu = " & orvilS.ibwonIlsu & ",
                        ril_icuilsu = " & orvilS.icuIlsu & ",
                        ril_isoilsu = " & orvilS.isoIlsu & ",
                        ril_ldrgilsu = " & orvilS.ldrgIlsu & ",
                        ril_wdrgilsu = " & orvilS.wdrgIlsu & ",
                        ril_saupkiho = '" & SqlEsc(orvilS.saupKiho) & "',
                        ril_saupmyung = '" & SqlEsc(orvilS.saupMyung) & "',
                        ril_jungno = '" & SqlEsc(orvilS.JungNO) & "',
                        ril_sisulkiho = '" & SqlEsc(orvilS.sisulKiho) & "',
                        ril_jabokiho = '" & SqlEsc(orvilS.jaboKiho) & "',
                        ril_acceptno = '" & SqlEsc(orvilS.acceptNO) & "',
                        ril_vouchno = '" & SqlEsc(orvilS.vouchNO) & "',
                        ril_ibload = '" & SqlEsc(orvilS.ibLoad) & "',
                        ril_doload = '" & SqlEsc(orvilS.doLoad) & "',
                        ril_upuser = '" & SqlEsc(orvslS.usrR.ID) & "', 
                        ril_update = DATE_FORMAT(now(),'%Y%m%d%H%i%s') 
                        WHERE ril_auto = " & orvilS.Auto & " "

            My_EXECUTE(myCon, inputQuery, "review")
        Else
            ' Insert branch. Auto is 0 here; dc starts at '0', the current user goes to ril_inuser
            ' and the time to ril_indate, and the update and delete audit columns start blank.
            inputQuery = " REPLACE INTO rvinlist
                        ( ril_auto, ril_saup, ril_chart, ril_yuhyung, ril_fibymd, ril_ibymd, ril_teymd, ril_startymd, ril_endymd, ril_ibtime, ril_tetime, ril_gubun, ril_jabo, 
                          ril_dept, ril_jinchal, ril_bscode, ril_chojae, ril_gongsang, ril_jongbl, ril_ibyuhyung, ril_teyuhyuhg, ril_sjhuhyu, ril_sjgubun, ril_sjtending, 
                          ril_ibindex, ril_ibindex2, ril_ibgubun, ril_tegubun, ril_previlsu, ril_prevkumak, ril_wibymd, ril_fwibymd, ril_wykiho, ril_result, ril_highrisk, 
                          ril_ldrg, ril_ldrgindex, ril_spygubun, ril_spying, ril_vcode, ril_restrict, ril_dpcode, ril_sangkumak, ril_toyakilsu, ril_suname, ril_sex, ril_birthday, 
                          ril_ibwonilsu, ril_icuilsu, ril_isoilsu, ril_ldrgilsu, ril_wdrgilsu, ril_saupkiho, ril_saupmyung, ril_jungno, ril_sisulkiho, ril_jabokiho, ril_acceptno, 
                          ril_vouchno, ril_ibload, ril_doload, ril_dc, ril_inuser, ril_upuser, ril_dcuser, ril_indate, ril_update, ril_dcdate, ril_etc1, ril_etc2, ril_etc3, 
                          ril_etc4, ril_etc5, ril_etc6, ril_etc7, ril_etc8, ril_etc9, ril_etc10 )
                        VALUES 
                        ( " & orvilS.Auto & ", '" & SqlEsc(orvilS.Saup) & "', '" & SqlEsc(orvilS.Chart) & "', '" & SqlEsc(orvilS.Yuhyung) & "', '" & SqlEsc(orvilS.FIbymd) & "', '" & SqlEsc(orvilS.Ibymd) & "', '" & SqlEsc(orvilS.Teymd) & "', '" & SqlEsc(orvilS.Startymd) & "',
                          '" & SqlEsc(orvilS.Endymd) & "', '" & SqlEsc(orvilS.ibTime) & "', '" & SqlEsc(orvilS.teTime) & "', '" & SqlEsc(orvilS.Gubun) & "', '" & SqlEsc(orvilS.Jabo) & "', '" & SqlEsc(orvilS.Dept) & "', '" & SqlEsc(orvilS.Jinchal) & "', '" & SqlEsc(orvilS.bsCode) & "', 
                          '" & SqlEsc(orvilS.Chojae) & "', '" & SqlEsc(orvilS.Gongsang) & "', '" & SqlEsc(orvilS.Jongbl) & "', '" & SqlEsc(orvilS.ibYuhyung) & "', '" & SqlEsc(orvilS.teYuhyuhg) & "', '" & SqlEsc(orvilS.sjHuhyu) & "', '" & SqlEsc(orvilS.sjGubun) & "', 
                          '" & SqlEsc(orvilS.sjTending) & "', '" & SqlEsc(orvilS.ibIndex) & "', '" & SqlEsc(orvilS.ibIndex2) & "', '" & SqlEsc(orvilS.ibGubun) & "', '" & SqlEsc(orvilS.teGubun) & "', " & orvilS.prevIlsu & ", " & orvilS.prevKumak & ",
                          '" & SqlEsc(orvilS.wIbymd) & "', '" & SqlEsc(orvilS.fwIbymd) & "', '" & SqlEsc(orvilS.wYKiho) & "', '" & SqlEsc(orvilS.Result) & "', '" & SqlEsc(orvilS.highRisk) & "', '" & SqlEsc(orvilS.lDrg) & "', '" & SqlEsc(orvilS.ldrgIndex) & "', 
                          '" & SqlEsc(orvilS.spyGubun) & "', '" & SqlEsc(orvilS.spyIng) & "', '" & SqlEsc(orvilS.vCode) & "', '" & SqlEsc(orvilS.Restrict) & "', '" & SqlEsc(orvilS.dpCode) & "', " & orvilS.sangKumak & ", " & orvilS.toyakIlsu & ", 
                          '" & SqlEsc(orvilS.Suname) & "', '" & SqlEsc(orvilS.Sex) & "', '" & SqlEsc(orvilS.birthDay) & "', " & orvilS.ibwonIlsu & ", " & orvilS.icuIlsu & ", " & orvilS.isoIlsu & ", " & orvilS.ldrgIlsu & ", " & orvilS.wdrgIlsu & ", 
                          '" & SqlEsc(orvilS.saupKiho) & "', '" & SqlEsc(orvilS.saupMyung) & "', '" & SqlEsc(orvilS.JungNO) & "', '" & SqlEsc(orvilS.sisulKiho) & "', '" & SqlEsc(orvilS.jaboKiho) & "', '" & SqlEsc(orvilS.acceptNO) & "', '" & SqlEsc(orvilS.vouchNO) & "', 
                          '" & SqlEsc(orvilS.ibLoad) & "', '" & SqlEsc(orvilS.doLoad) & "', '0', '" & SqlEsc(orvslS.usrR.ID) & "', '', '', DATE_FORMAT(now(),'%Y%m%d%H%i%s'), '', '', 
                          '', '', '', '', '', '', '', '', '', '' ) "

            ' LAST_INSERT_ID is kept per connection, so the read that follows must run on the same
            ' myCon with no other insert in between.
            My_EXECUTE(myCon, inputQuery, "review")
            ' The new row's id, which reviewTableInsert hands to the daily headers.
            orvilS.Auto = myVal(My_SELECT(myCon, " SELECT LAST_INSERT_ID() ", "review").Rows(0)(0))
        End If
    End Sub

    ''' <summary>
    ''' Writes one day: first its header, then its diagnosis, reference, treatment and prescription
    ''' rows. orvdS is passed ByRef, so the ids assigned here remain in the caller's element.
    ''' </summary>
    Private Sub reivewDateInsert(ByRef orvdS As rvDetailStructure, ByVal orvslS As rvSubjectListStructure)
        Dim i As Integer = 0

        ' Must run first. Besides fixing orvdS.rvlS.Auto, when the header already exists it marks
        ' that header's earlier children dc '2' before the new ones are written below.
        rvlTableInsert(orvdS.rvlS, orvslS)

        ' The details were built before their header had an id; each takes the header's id now.
        For i = 1 To UBound(orvdS.rvdS)
            orvdS.rvdS(i).rlAuto = orvdS.rvlS.Auto
            rvdTableInsert(orvdS.rvdS(i), orvslS)
        Next

        For i = 1 To UBound(orvdS.rvrS)
            orvdS.rvrS(i).rlAuto = orvdS.rvlS.Auto
            rvrTableInsert(orvdS.rvrS(i), orvslS)
        Next

        ' Treatment rows are written before prescription rows; each goes to the yearly table
        ' chosen by its own Ymd.
        For i = 1 To UBound(orvdS.rvtS)
            orvdS.rvtS(i).rlAuto = orvdS.rvlS.Auto
            rvtTableInsert(orvdS.rvtS(i), orvslS)
        Next

        For i = 1 To UBound(orvdS.rvpS)
            orvdS.rvpS(i).rlAuto = orvdS.rvlS.Auto
            rvpTableInsert(orvdS.rvpS(i), orvslS)
        Next
    End Sub


    ''' <summary>
    ''' Upserts one day header under its admission id. When the header is found, the day's existing
    ''' children are marked dc '2' and the header is updated; otherwise a new header is inserted and
    ''' its id read back.
    ''' </summary>
    Private Sub rvlTableInsert(ByRef orvlS As rvListStructure, ByVal orvslS As rvSubjectListStructure)
        Dim inputQuery As String

        orvlS.Auto = rvlAutoSeek(orvlS.rilAuto, orvlS.Saup, orvlS.Weibgu, orvlS.Chart, orvlS.Yuhyung, orvlS.Jinchal, orvlS.Dept, orvlS.Ymd, orvlS.rvIndex)

        If orvlS.Auto > 0 Then
            ' Runs before the update, so afterwards the only active rows (dc below '1') for this
            ' header, chart and day are the ones reivewDateInsert writes next.
            rvDateDelete(orvlS.Auto, orvlS.Chart, orvlS.Ymd, orvslS.usrR.ID)

            ' Update branch. The key columns, dc and the insert audit columns keep their stored
            ' values. rl_jumin goes through Encryptsql, whose result is placed without quotes, so
            ' it must be a complete SQL expression.
            inputQuery = " UPDATE rvlist SET
                        rl_chojae = '" & SqlEsc(orvlS.Chojae) & "', 
                        rl_examIndex = '" & SqlEsc(orvlS.examIndex) & "', 
                        rl_ackgubun = '" & SqlEsc(orvlS.ackGubun) & "', 
                        rl_jy = '" & SqlEsc(orvlS.Jy) & "',
                        rl_yewe = '" & SqlEsc(orvlS.Yewe) & "',
                        rl_time = '" & SqlEsc(orvlS.Time) & "',
                        rl_suname = '" & SqlEsc(orvlS.Suname) & "',
                        rl_jumin = " & Encryptsql(orvlS.Jumin) & ",
                        rl_sex = '" & SqlEsc(orvlS.Sex) & "',
                        rl_birthday = '" & SqlEsc(orvlS.birthDay) & "',
                        rl_piboname = '" & SqlEsc(orvlS.piboName) & "',
                        rl_pregnant = '" & SqlEsc(orvlS.Pregnant) & "',
                        rl_gongsang = '" & SqlEsc(orvlS.Gongsang) & "',
                        rl_jongbl = '" & SqlEsc(orvlS.Jongbl) & "',
                        rl_saupkiho = '" & SqlEsc(orvlS.saupKiho) & "',
                        rl_saupmyung = '" & SqlEsc(orvlS.saupMyung) & "',
                        rl_jungno = '" & SqlEsc(orvlS.JungNO) & "',
                        rl_sisulkiho = '" & SqlEsc(orvlS.sisulKiho) & "',
                        rl_jabokiho = '" & SqlEsc(orvlS.jaboKiho) & "',
                        rl_acceptno = '" & SqlEsc(orvlS.acceptNO) & "',
                        rl_vouchno = '" & SqlEsc(orvlS.vouchNO) & "',
                        rl_sjhuhyu = '" & SqlEsc(orvlS.sjHuhyu) & "',
                        rl_sjgubun = '" & SqlEsc(orvlS.sjGubun) & "',
                        rl_sjtending = '" & SqlEsc(orvlS.sjTending) & "',
                        rl_bohungubun = '" & SqlEsc(orvlS.bohunGubun) & "',
                        rl_bohunno = '" & SqlEsc(orvlS.bohunNO) & "',
                        rl_injinchal = '" & SqlEsc(orvlS.inJinchal) & "',
                        rl_dockind = '" & SqlEsc(orvlS.docKind) & "',
                        rl_docmeonheo = '" & SqlEsc(orvlS.docMeonheo) & "',
                        rl_week = '" & SqlEsc(orvlS.Week) & "',
                        rl_fibymd = '" & SqlEsc(orvlS.FIbymd) & "',
                        rl_ibymd = '" & SqlEsc(orvlS.Ibymd) & "',
                        rl_teymd = '" & SqlEsc(orvlS.Teymd) & "',
                        rl_startymd = '" & SqlEsc(orvlS.Startymd) & "',
                        rl_endymd = '" & SqlEsc(orvlS.Endymd) & "',
                        rl_jabo = '" & SqlEsc(orvlS.Jabo) & "',
                        rl_itjinchal = '" & SqlEsc(orvlS.itJinchal) & "',
                        rl_bscode = '" & SqlEsc(orvlS.bsCode) & "',
                        rl_hanbang = '" & SqlEsc(orvlS.Hanbang) & "',                        
                        rl_upuser = '" & SqlEsc(orvslS.usrR.ID) & "', 
                        rl_update = DATE_FORMAT(now(),'%Y%m%d%H%i%s') 
                        WHERE rl_auto = " & orvlS.Auto & " "

            My_EXECUTE(myCon, inputQuery, "review")
        Else
            ' Insert branch. rl_rilauto carries the admission id set by reviewTableInsert; dc
            ' starts at '0', and the current user and time fill the insert audit columns.
            inputQuery = " REPLACE INTO rvlist
                        ( rl_auto, rl_rilauto, rl_saup, rl_weibgu, rl_chart, rl_yuhyung, rl_jinchal, rl_dept, rl_ymd, rl_chojae, rl_examIndex, rl_rvindex, rl_ackgubun, rl_jy, 
                          rl_yewe, rl_time, rl_suname, rl_jumin, rl_sex, rl_birthday, rl_piboname, rl_pregnant, rl_gongsang, rl_jongbl, rl_saupkiho, rl_saupmyung, rl_jungno, 
                          rl_sisulkiho, rl_jabokiho, rl_acceptno, rl_vouchno, rl_sjhuhyu, rl_sjgubun, rl_sjtending, rl_bohungubun, rl_bohunno, rl_injinchal, rl_dockind, 
                          rl_docmeonheo, rl_week, rl_fibymd, rl_ibymd, rl_teymd, rl_startymd, rl_endymd, rl_jabo, rl_itjinchal, rl_bscode, rl_hanbang, rl_dc, rl_inuser, rl_upuser, 
                          rl_dcuser, rl_indate, rl_update, rl_dcdate, rl_etc1, rl_etc2, rl_etc3, rl_etc4, rl_etc5, rl_etc6, rl_etc7, rl_etc8, rl_etc9, rl_etc10 )
                        VALUES 
                        ( " & orvlS.Auto & ", " & orvlS.rilAuto & ", '" & SqlEsc(orvlS.Saup) & "', '" & SqlEsc(orvlS.Weibgu) & "', '" & SqlEsc(orvlS.Chart) & "', '" & SqlEsc(orvlS.Yuhyung) & "', '" & SqlEsc(orvlS.Jinchal) & "', '" & SqlEsc(orvlS.Dept) & "', 
                          '" & SqlEsc(orvlS.Ymd) & "', '" & SqlEsc(orvlS.Chojae) & "', '" & SqlEsc(orvlS.examIndex) & "', '" & SqlEsc(orvlS.rvIndex) & "', '" & SqlEsc(orvlS.ackGubun) & "', '" & SqlEsc(orvlS.Jy) & "', '" & SqlEsc(orvlS.Yewe) & "', '" & SqlEsc(orvlS.Time) & "', 
                          '" & SqlEsc(orvlS.Suname) & "', " & Encryptsql(orvlS.Jumin) & ", '" & SqlEsc(orvlS.Sex) & "', '" & SqlEsc(orvlS.birthDay) & "', '" & SqlEsc(orvlS.piboName) & "', '" & SqlEsc(orvlS.Pregnant) & "', '" & SqlEsc(orvlS.Gongsang) & "', 
                          '" & SqlEsc(orvlS.Jongbl) & "', '" & SqlEsc(orvlS.saupKiho) & "', '" & SqlEsc(orvlS.saupMyung) & "', '" & SqlEsc(orvlS.JungNO) & "', '" & SqlEsc(orvlS.sisulKiho) & "', '" & SqlEsc(orvlS.jaboKiho) & "', '" & SqlEsc(orvlS.acceptNO) & "', 
                          '" & SqlEsc(orvlS.vouchNO) & "', '" & SqlEsc(orvlS.sjHuhyu) & "', '" & SqlEsc(orvlS.sjGubun) & "', '" & SqlEsc(orvlS.sjTending) & "', '" & SqlEsc(orvlS.bohunGubun) & "', '" & SqlEsc(orvlS.bohunNO) & "', '" & SqlEsc(orvlS.inJinchal) & "', 
                          '" & SqlEsc(orvlS.docKind) & "', '" & SqlEsc(orvlS.docMeonheo) & "', '" & SqlEsc(orvlS.Week) & "', '" & SqlEsc(orvlS.FIbymd) & "', '" & SqlEsc(orvlS.Ibymd) & "', '" & SqlEsc(orvlS.Teymd) & "', '" & SqlEsc(orvlS.Startymd) & "', 
                          '" & SqlEsc(orvlS.Endymd) & "', '" & SqlEsc(orvlS.Jabo) & "', '" & SqlEsc(orvlS.itJinchal) & "', '" & SqlEsc(orvlS.bsCode) & "', '" & SqlEsc(orvlS.Hanbang) & "', '0', '" & SqlEsc(orvslS.usrR.ID) & "', '', '', 
                          DATE_FORMAT(now(),'%Y%m%d%H%i%s'), '', '', '', '', '', '', '', '', '', '', '', '' ) "

            ' The same connection rule as for rvinlist applies to the LAST_INSERT_ID read that
            ' follows.
            My_EXECUTE(myCon, inputQuery, "review")
            ' The new row's id, which its detail rows take as their rlauto.
            orvlS.Auto = myVal(My_SELECT(myCon, " SELECT LAST_INSERT_ID() ", "review").Rows(0)(0))
        End If
    End Sub
    ''' <summary>
    ''' Writes one diagnosis row with REPLACE. rlAuto must already hold the header id; Auto is
    ''' whatever the builder set. Seq is unquoted, dc starts at '0', and the user and time fill the
    ''' insert audit columns.
    ''' </summary>
    Private Sub rvdTableInsert(ByRef orvdS As rvDisStructure, ByVal orvslS As rvSubjectListStructure)
        Dim inputQuery As String

        inputQuery = " REPLACE INTO rvdis
                    ( rd_auto, rd_rlauto, rd_saup, rd_weibgu, rd_chart, rd_yuhyung, rd_jinchal, rd_dept, rd_ymd, rd_rvindex, rd_seq, rd_skcode, rd_korname, rd_engname, rd_kwamok, 
                      rd_symd, rd_part, rd_sanghae, rd_specialcode, rd_result, rd_dockind, rd_docmeonheo, rd_skgubun, rd_sksex, rd_skdrg, rd_drggubun, rd_imperfect, rd_notmain, 
                      rd_ibload, rd_doload, rd_mansung, rd_jungji, rd_dc, rd_inuser, rd_upuser, rd_dcuser, rd_indate, rd_update, rd_dcdate, rd_etc1, rd_etc2, rd_etc3, rd_etc4, 
                      rd_etc5, rd_etc6, rd_etc7, rd_etc8, rd_etc9, rd_etc10 )
                    VALUES 
                    ( " & orvdS.Auto & ", " & orvdS.rlAuto & ", '" & SqlEsc(orvdS.Saup) & "', '" & SqlEsc(orvdS.Weibgu) & "', '" & SqlEsc(orvdS.Chart) & "', '" & SqlEsc(orvdS.Yuhyung) & "', '" & SqlEsc(orvdS.Jinchal) & "', '" & SqlEsc(orvdS.Dept) & "', 
                      '" & SqlEsc(orvdS.Ymd) & "', '" & SqlEsc(orvdS.rvIndex) & "', " & orvdS.Seq & ", '" & SqlEsc(orvdS.skCode) & "', '" & SqlEsc(orvdS.korName) & "', '" & SqlEsc(orvdS.engName) & "', '" & SqlEsc(orvdS.Kwamok) & "', '" & SqlEsc(orvdS.Symd) & "', 
                      '" & SqlEsc(orvdS.Part) & "', '" & SqlEsc(orvdS.Sanghae) & "', '" & SqlEsc(orvdS.specialCode) & "', '" & SqlEsc(orvdS.Result) & "', '" & SqlEsc(orvdS.docKind) & "', '" & SqlEsc(orvdS.docMeonheo) & "', '" & SqlEsc(orvdS.skGubun) & "', 
                      '" & SqlEsc(orvdS.skSex) & "', '" & SqlEsc(orvdS.skDrg) & "', '" & SqlEsc(orvdS.drgGubun) & "', '" & SqlEsc(orvdS.Imperfect) & "', '" & SqlEsc(orvdS.notMain) & "', '" & SqlEsc(orvdS.ibLoad) & "', '" & SqlEsc(orvdS.doLoad) & "',  
                      '" & SqlEsc(orvdS.Mansung) & "', '" & SqlEsc(orvdS.Jungji) & "', '0', '" & SqlEsc(orvslS.usrR.ID) & "', '', '', DATE_FORMAT(now(),'%Y%m%d%H%i%s'), '', '', 
                      '', '', '', '', '', '', '', '', '', '' ) "

        My_EXECUTE(myCon, inputQuery, "review")
    End Sub

    ''' <summary>
    ''' Writes one reference row with REPLACE, following the same rules as rvdTableInsert. Seq and
    ''' ysSeq are concatenated unquoted as numbers.
    ''' </summary>
    Private Sub rvrTableInsert(ByRef orvrS As rvRefStructure, ByVal orvslS As rvSubjectListStructure)
        Dim inputQuery As String

        inputQuery = " REPLACE INTO rvref
                    ( rr_auto, rr_rlauto, rr_saup, rr_weibgu, rr_chart, rr_yuhyung, rr_jinchal, rr_dept, rr_ymd, rr_rvindex, rr_seq, rr_spgubun, rr_spcode, rr_yscode, rr_ysMyung, 
                      rr_ysseq, rr_chamgo, rr_gyobu, rr_dc, rr_inuser, rr_upuser, rr_dcuser, rr_indate, rr_update, rr_dcdate, rr_etc1, rr_etc2, rr_etc3, rr_etc4, rr_etc5, rr_etc6, 
                      rr_etc7, rr_etc8, rr_etc9, rr_etc10 )
                    VALUES 
                    ( " & orvrS.Auto & ", " & orvrS.rlAuto & ", '" & SqlEsc(orvrS.Saup) & "', '" & SqlEsc(orvrS.Weibgu) & "', '" & SqlEsc(orvrS.Chart) & "', '" & SqlEsc(orvrS.Yuhyung) & "', '" & SqlEsc(orvrS.Jinchal) & "', '" & SqlEsc(orvrS.Dept) & "', 
                      '" & SqlEsc(orvrS.Ymd) & "', '" & SqlEsc(orvrS.rvIndex) & "', " & orvrS.Seq & ", '" & SqlEsc(orvrS.spGubun) & "', '" & SqlEsc(orvrS.spCode) & "', '" & SqlEsc(orvrS.ysCode) & "', '" & SqlEsc(orvrS.ysMyung) & "', " & orvrS.ysSeq & ", 
                      '" & SqlEsc(orvrS.Chamgo) & "', '" & SqlEsc(orvrS.Gyobu) & "', '0', '" & SqlEsc(orvslS.usrR.ID) & "', '', '', DATE_FORMAT(now(),'%Y%m%d%H%i%s'), '', '', 
                      '', '', '', '', '', '', '', '', '', '' ) "

        My_EXECUTE(myCon, inputQuery, "review")
    End Sub

    Private Sub rvtTableInsert(ByRef orvtS As rvTrStructure, ByVal orvslS As rvSubjectListStructure)
        Dim inputQuery As String

        ' The table name is 'rvtr' plus the first four characters of Ymd, so a row whose Ymd
        ' starts with YYYY goes to rvtrYYYY, and that table must exist.
        Dim rvtrTable As String = "rvtr" & Left(orvtS.Ymd, 4)
        ' The numeric fields (hToyak, Ilto, Haesu, Chongto, the Danga and Kumak amounts) are
        ' concatenated unquoted, so their text takes the form VB's conversion of each value gives.
        inputQuery = " REPLACE INTO " & rvtrTable & "
                    ( rt_auto, rt_rlauto, rt_saup, rt_weibgu, rt_chart, rt_yuhyung, rt_jinchal, rt_dept, rt_ymd, rt_rvindex, rt_seq, rt_odrseq, rt_autosuga, rt_yscode, rt_ycode, 
                      rt_ysmyung, rt_gu, rt_wecode, rt_htoyak, rt_ilto, rt_haesu, rt_chongto, rt_yongbup, rt_yongbupname, rt_chamgo, rt_extend, rt_dpgubun, rt_dpcode, 
                      rt_dpyoyangkiho, rt_changedate, rt_jumsu, rt_jumsuperdanga, rt_danga, rt_gasandanga, rt_tejang, rt_kumak, rt_kumak1, rt_kumak2, rt_bonkumak, rt_chungkumak, 
                      rt_allkumak, rt_selectkumak, rt_bigupkumak, rt_hcode, rt_mcode, rt_ohcode, rt_omcode, rt_ehcode, rt_emcode, rt_shcode, rt_smcode, rt_injinchal, rt_dockind, 
                      rt_docmeonheo, rt_jkymd, rt_yakgu, rt_gasan, rt_junyong, rt_sungbun, rt_notjumsu, rt_notldrg, rt_notwdrg, rt_notdrg, rt_nottusuk, rt_amp, rt_originilto, 
                      rt_restilto, rt_dc, rt_inuser, rt_upuser, rt_dcuser, rt_indate, rt_update, rt_dcdate, rt_etc1, rt_etc2, rt_etc3, rt_etc4, rt_etc5, rt_etc6, rt_etc7, rt_etc8, 
                      rt_etc9, rt_etc10 )
                    VALUES 
                    ( " & orvtS.Auto & ", " & orvtS.rlAuto & ", '" & SqlEsc(orvtS.Saup) & "', '" & SqlEsc(orvtS.Weibgu) & "', '" & SqlEsc(orvtS.Chart) & "', '" & SqlEsc(orvtS.Yuhyung) & "', '" & SqlEsc(orvtS.Jinchal) & "', '" & SqlEsc(orvtS.Dept) & "', 
                      '" & SqlEsc(orvtS.Ymd) & "', '" & SqlEsc(orvtS.rvIndex) & "', " & orvtS.Seq & ", " & orvtS.odrSeq & ", '" & SqlEsc(orvtS.autoSuga) & "', '" & SqlEsc(orvtS.ysCode) & "', '" & SqlEsc(orvtS.yCode) & "', '" & SqlEsc(orvtS.ysMyung) & "', 
                      '" & SqlEsc(orvtS.Gu) & "', '" & SqlEsc(orvtS.weCode) & "', " & orvtS.hToyak & ", " & orvtS.Ilto & ", " & orvtS.Haesu & ", " & orvtS.Chongto & ", '" & SqlEsc(orvtS.Yongbup) & "', '" & SqlEsc(orvtS.yongbupName) & "', 
                      '" & SqlEsc(orvtS.Chamgo) & "', '" & SqlEsc(orvtS.Extend) & "', '" & SqlEsc(orvtS.dpGubun) & "', '" & SqlEsc(orvtS.dpCode) & "', '" & SqlEsc(orvtS.dpYoyangkiho) & "', '" & SqlEsc(orvtS.changeDate) & "', " & orvtS.Jumsu & ", 
                      " & orvtS.jumsuPerDanga & ", " & orvtS.Danga & ", " & orvtS.gasanDanga & ", " & orvtS.Tejang & ", " & orvtS.Kumak & ", " & orvtS.Kumak1 & ", " & orvtS.Kumak2 & " , " & orvtS.bonKumak & ",
                      " & orvtS.chungKumak & ", " & orvtS.allKumak & ", " & orvtS.selectKumak & ", " & orvtS.bigupKumak & ", '" & SqlEsc(orvtS.hCode) & "', '" & SqlEsc(orvtS.mCode) & "', '" & SqlEsc(orvtS.ohCode) & "', 
                      '" & SqlEsc(orvtS.omCode) & "', '" & SqlEsc(orvtS.ehCode) & "', '" & SqlEsc(orvtS.emCode) & "', '" & SqlEsc(orvtS.shCode) & "', '" & SqlEsc(orvtS.smCode) & "', '" & SqlEsc(orvtS.inJinchal) & "', '" & SqlEsc(orvtS.docKind) & "', 
                      '" & SqlEsc(orvtS.docMeonheo) & "', '" & SqlEsc(orvtS.Jkymd) & "', '" & SqlEsc(orvtS.Yakgu) & "', '" & SqlEsc(orvtS.Gasan) & "', '" & SqlEsc(orvtS.Junyong) & "', '" & SqlEsc(orvtS.Sungbun) & "', '" & SqlEsc(orvtS.notJumsu) & "', 
                      '" & SqlEsc(orvtS.notLDrg) & "', '" & SqlEsc(orvtS.notWDrg) & "', '" & SqlEsc(orvtS.notDrg) & "', '" & SqlEsc(orvtS.notTusuk) & "', '" & SqlEsc(orvtS.Amp) & "', " & orvtS.originIlto & ", " & orvtS.restIlto & ", '0', 
                      '" & SqlEsc(orvslS.usrR.ID) & "', '', '', DATE_FORMAT(now(),'%Y%m%d%H%i%s'), '', '', '', '', '', '', '', '', '', '', '', '' ) "

        My_EXECUTE(myCon, inputQuery, "review")
    End Sub

    Private Sub rvpTableInsert(ByRef orvpS As rvPrStructure, ByVal orvslS As rvSubjectListStructure)
        Dim inputQuery As String

        ' Same yearly rule as for treatments: 'rvpr' plus the first four characters of Ymd.
        Dim rvprTable As String = "rvpr" & Left(orvpS.Ymd, 4)

        ' Gyobu, Seq, Gigan, Days and the dose figures are written unquoted as numbers; bonGubun
        ' carries the code chosen in rvpStructureSetting.
        inputQuery = " REPLACE INTO " & rvprTable & "
                    ( rp_auto, rp_rlauto, rp_saup, rp_weibgu, rp_chart, rp_yuhyung, rp_jinchal, rp_dept, rp_ymd, rp_rvindex, rp_gyobu, rp_seq, rp_gigan, rp_days, rp_yscode, 
                      rp_ycode, rp_ysmyung, rp_yakgu, rp_htoyak, rp_ilto, rp_haesu, rp_chongto, rp_yongbup, rp_yongbupname, rp_gu, rp_bongubun, rp_dc, rp_inuser, rp_upuser, 
                      rp_dcuser, rp_indate, rp_update, rp_dcdate, rp_etc1, rp_etc2, rp_etc3, rp_etc4, rp_etc5, rp_etc6, rp_etc7, rp_etc8, rp_etc9, rp_etc10 )
                    VALUES 
                    ( " & orvpS.Auto & ", " & orvpS.rlAuto & ", '" & SqlEsc(orvpS.Saup) & "', '" & SqlEsc(orvpS.Weibgu) & "', '" & SqlEsc(orvpS.Chart) & "', '" & SqlEsc(orvpS.Yuhyung) & "', '" & SqlEsc(orvpS.Jinchal) & "', '" & SqlEsc(orvpS.Dept) & "', 
                      '" & SqlEsc(orvpS.Ymd) & "', '" & SqlEsc(orvpS.rvIndex) & "', " & orvpS.Gyobu & ", " & orvpS.Seq & ", " & orvpS.Gigan & ", " & orvpS.Days & ", '" & SqlEsc(orvpS.ysCode) & "', '" & SqlEsc(orvpS.yCode) & "', '" & SqlEsc(orvpS.ysMyung) & "', 
                      '" & SqlEsc(orvpS.Yakgu) & "', " & orvpS.hToyak & ", " & orvpS.Ilto & ", " & orvpS.Haesu & ", " & orvpS.Chongto & ", '" & SqlEsc(orvpS.Yongbup) & "', '" & SqlEsc(orvpS.yongbupName) & "', '" & SqlEsc(orvpS.Gu) & "', 
                      '" & SqlEsc(orvpS.bonGubun) & "', '0', '" & SqlEsc(orvslS.usrR.ID) & "', '', '', DATE_FORMAT(now(),'%Y%m%d%H%i%s'), '', '', '', '', '', '', '', '', '', '', '', '' ) "

        My_EXECUTE(myCon, inputQuery, "review")
    End Sub


    ''' <summary>
    ''' Soft-deletes all four kinds of child row for one day header by setting dc '2' with the user
    ''' and time. Rows are matched on header id, chart and day; the treatment and prescription rows
    ''' are looked for in the tables for the year of Ymd.
    ''' </summary>
    Private Sub rvDateDelete(ByVal rlAuto As Double, ByVal Chart As String, ByVal Ymd As String, ByVal ouserID As String)
        Dim inputQuery As String

        ' Only active rows (dc below '1') are touched, so rows already marked keep their first
        ' dcuser and dcdate.
        inputQuery = " UPDATE rvdis SET 
                rd_dc = '2', 
                rd_dcuser = '" & SqlEsc(ouserID) & "', 
                rd_dcdate = DATE_FORMAT(now(),'%Y%m%d%H%i%s') 
                WHERE rd_rlauto = " & rlAuto & "
                AND rd_chart = '" & SqlEsc(Chart) & "'
                AND rd_ymd = '" & SqlEsc(Ymd) & "'
                AND rd_dc < '1' "

        My_EXECUTE(myCon, inputQuery, "review")

        inputQuery = " UPDATE rvref SET 
                rr_dc = '2', 
                rr_dcuser = '" & SqlEsc(ouserID) & "', 
                rr_dcdate = DATE_FORMAT(now(),'%Y%m%d%H%i%s') 
                WHERE rr_rlauto = " & rlAuto & "
                AND rr_chart = '" & SqlEsc(Chart) & "'
                AND rr_ymd = '" & SqlEsc(Ymd) & "'
                AND rr_dc < '1' "

        My_EXECUTE(myCon, inputQuery, "review")

        ' These table names use the same rule as rvtTableInsert and rvpTableInsert, so the rows
        ' marked here are in the tables those methods write to for the same Ymd.
        Dim rvtrTable As String = "rvtr" & Left(Ymd, 4)

        inputQuery = " UPDATE " & rvtrTable & " SET 
                rt_dc = '2', 
                rt_dcuser = '" & SqlEsc(ouserID) & "', 
                rt_dcdate = DATE_FORMAT(now(),'%Y%m%d%H%i%s') 
                WHERE rt_rlauto = " & rlAuto & "
                AND rt_chart = '" & SqlEsc(Chart) & "'
                AND rt_ymd = '" & SqlEsc(Ymd) & "'
                AND rt_dc < '1' "

        My_EXECUTE(myCon, inputQuery, "review")

        Dim rvprTable As String = "rvpr" & Left(Ymd, 4)

        inputQuery = " UPDATE " & rvprTable & " SET 
                rp_dc = '2', 
                rp_dcuser = '" & SqlEsc(ouserID) & "', 
                rp_dcdate = DATE_FORMAT(now(),'%Y%m%d%H%i%s') 
                WHERE rp_rlauto = " & rlAuto & "
                AND rp_chart = '" & SqlEsc(Chart) & "'
                AND rp_ymd = '" & SqlEsc(Ymd) & "'
                AND rp_dc < '1' "

        My_EXECUTE(myCon, inputQuery, "review")
    End Sub

    ''' <summary>
    ''' Appending "" turns Nothing into an empty string before MySqlHelper.EscapeString escapes
    ''' quote and backslash characters, so the value can sit between the single quotes of the
    ''' statements built above.
    ''' </summary>
    Private Function SqlEsc(ByVal value As String) As String
        Return MySqlHelper.EscapeString(value & "")
    End Function

End Module
