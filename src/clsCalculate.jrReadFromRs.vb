' Builds one jrRecord from a database row and the patient's ittRecord. Text columns are trimmed,
' and null text columns become empty strings. Several fields are then overridden for rows whose
' weibgu is "1", either with ittRecord values or with lookup results. For those rows, lookups
' against the same jrTbl in dbName refine chojae, the trust and infection flags and toyak. The
' checkTrue flag chooses between doctor subject and trust-list lookups and the toyak requery, and
' WorkRecords and WSREC settings gate some of these steps.
Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate

    ''' <summary>
    ''' Looks for any other row with the same saup, weibgu, chart, yuhyung and date that has
    ''' jr_toyak = 1 and jr_dc not '1', and returns its jr_toyak. The table name is formatted into
    ''' the text because it cannot be a bound parameter; every other value is bound through the
    ''' anonymous object, whose property names match the @ placeholders.
    ''' </summary>
    Private Function getIbwonNotWardFee(ByVal dbName As String, ByVal jrTbl As String, ByVal Saup As String, ByVal Weibgu As String, ByVal Chart As String,
                                        ByVal Yuhyung As String, ByVal Ymd As String) As Integer
        Dim sql As String

        sql = String.Format(" SELECT jr_toyak FROM {0}
      WHERE jr_saup = @Saup
      AND jr_weibgu = @Weibgu
      AND jr_chart = @Chart
      AND jr_yuhyung = @Yuhyung
      AND jr_ymd = @Ymd
      AND jr_toyak = 1
      AND jr_dc <> '1'
      LIMIT 1 ", jrTbl)
        Return DpQuerySingle(Of Integer)(myCon, sql, New With {.Saup = Saup, .Weibgu = Weibgu, .Chart = Chart, .Yuhyung = Yuhyung, .Ymd = Ymd}, dbName)
    End Function

    Public Function jrReadFromRs(ByVal dR As DataRow, ByVal Jumin As String, ByRef itR As ittRecord,
                               Optional ByVal checkTrue As Boolean = False, Optional ByVal dbName As String = "",
                               Optional ByVal jrTbl As String = "", Optional ByVal cdsR As calculateDataSetRecord = Nothing) As jrRecord
        Dim Result As jrRecord

        Result = New jrRecord
        With Result
            .Initialize()

            .Auto = dR("jr_auto")
            ' Appending "" turns a DBNull column into an empty string before Trim. The numeric
            ' columns from jr_toyak onward are assigned directly instead.
            .Saup = Trim(dR("jr_saup") & "")
            .Weibgu = Trim(dR("jr_weibgu") & "")
            .Chart = Trim(dR("jr_chart") & "")
            .Yuhyung = Trim(dR("jr_yuhyung") & "")
            .Jinchal = Trim(dR("jr_jinchal") & "")
            .Dd = Trim(dR("jr_dd") & "")
            .Ymd = Trim(dR("jr_ymd") & "")
            .Chojae = Trim(dR("jr_chojae") & "")
            .Yewe = Trim(dR("jr_yewe") & "")
            .Time = Trim(dR("jr_time") & "")
            .Jy = Trim(dR("jr_jy") & "")
            .Gongje = Trim(dR("jr_gongje") & "")
            .Gongsang = Trim(dR("jr_gongsang") & "")
            If Trim(.Weibgu) = "1" Then
                .Gongsang = Trim(itR.Gongsang)
            End If
            ' Gongsang survives only for yuhyung 04 or 05. A "G" value is further limited to
            ' yuhyung 04 on or after 20110101. Dates are yyyymmdd strings, so string order is date
            ' order. For example, Ymd "20101231", yuhyung "04" and Gongsang "g" gives "0".
            Select Case Trim(.Yuhyung)
                Case "04", "05"
                Case Else
                    .Gongsang = "0"
            End Select
            If (Trim(.Ymd) < "20110101" Or Trim(.Yuhyung) <> "04") And UCase(.Gongsang) = "G" Then
                .Gongsang = "0"
            End If
            .Sex = sexSeek(Jumin)
            ' Age is the first three characters of NaiGaesan's result for the visit date,
            ' converted by myVal.
            .Age = myVal(Left(NaiGaesan(.Ymd, Jumin), 3))
            .Toyak = dR("jr_toyak")
            .Chong = dR("jr_chong")
            .Bon = dR("jr_bon")
            .Chung = dR("jr_chung")
            .Bigub = dR("jr_bigupyeo")
            .Gyobu = dR("jr_gyobu")
            .Chongto = dR("jr_chongto")
            .Gigan = dR("jr_gigan")
            .Jongbl = Trim(dR("jr_jongbl") & "")
            .Kwamok = Trim(dR("jr_kwamok") & "")
            .SisulKiho = Trim(dR("jr_sisulkiho") & "")
            .sjHuhyu = Trim(dR("jr_sjhuhyu") & "")
            .sjGubun = Trim(dR("jr_sjgubun") & "")
            .Simsa = Trim(dR("jr_simsa") & "")
            .Gongdong = Trim(dR("jr_gongdong") & "")
            ' Any value other than "1", including blank, becomes 0. Option Strict Off lets the
            ' integer go into this field.
            If Trim(.Gongdong) <> "1" Then
                .Gongdong = 0
            End If
            .Jr1 = Trim(dR("jr_etc1") & "")
            .Jr2 = Trim(dR("jr_etc2") & "")
            .teChongto = dR("jr_techongto")

            If Trim(.Weibgu) = "1" Then
                ' For weibgu 1 the lookup result is used, and the row's jr_jinchal is the fallback
                ' when the lookup returns blank.
                .IJinchal = bshJinchalSeek(myCon, .Chart, itR.Ibymd, .Ymd, itR.Bscode,
                                         itR.bedYmd, itR.bedTime, itR.bedReason,
                                         itR.bedReasonText, itR.bedDay, itR.notDeferBed, cdsR.ibwonDS)
                If Trim(.IJinchal) = "" Then
                    .IJinchal = Trim(.Jinchal)
                End If
            Else
                .IJinchal = Trim(.Jinchal)
            End If
            .Etc6 = Trim(dR("jr_etc6") & "")
            ' Duty keeps the row's own jr_etc6 even when Etc6 is then replaced with itR.Duty.
            .Duty = .Etc6
            If Trim(.Weibgu) = "1" Then
                .Etc6 = Trim(itR.Duty)
            End If
            .Etc7 = Trim(dR("jr_etc7") & "")
            .examIndex = .Etc7
            .Etc8 = Trim(dR("jr_etc8") & "")
            If Trim(.Weibgu) = "1" Then
                ' Etc8 keeps itR.bohunGubun only when that value is "5"; otherwise it takes
                ' itR.Jaboyn.
                .Etc8 = Trim(itR.bohunGubun)
                If Trim(.Etc8) <> "5" Then
                    .Etc8 = Trim(itR.Jaboyn)
                End If
            End If
            If Trim(.Weibgu) = "1" Then
                .Etc13 = Trim(itR.Restrict)
            Else
                .Etc13 = Trim(dR("jr_etc13") & "")
            End If
            .Restrict = .Etc13
            .Np = Trim(dR("jr_np") & "")
            ' jr_etc14 packs a count in its first character and indexes after it. For example, "3
            ' 12 15" gives Etc14 "3" and otherIndexes "12 15". A blank value or a first character
            ' below "1" gives 0.
            .Etc14 = Left(Trim(dR("jr_etc14") & ""), 1)
            If Trim(.Etc14) < "1" Then
                .Etc14 = 0
            End If
            .otherCount = .Etc14
            .otherIndexes = Trim(Mid(Trim(dR("jr_etc14") & ""), 2))
            ' jr_etc15 holds a flag in its first character and five characters for Jr13. For
            ' example, "112345" gives Etc15 "1" and Jr13 "12345". A flag other than "1" becomes 0.
            .Etc15 = Left(Trim(dR("jr_etc15") & ""), 1)
            If Trim(.Etc15) <> "1" Then
                .Etc15 = 0
            End If
            .Jr13 = Mid(Trim(dR("jr_etc15") & ""), 2, 5)
            .Suname = Trim(dR("jr_suname") & "")
            .jrEtc7 = Trim(dR("jr_etc17") & "")
            If Trim(.jrEtc7) = "" Then
                .jrEtc7 = "000000"
            End If
            .jrEtc8 = Trim(dR("jr_etc18") & "")
            .jrEtc9 = Trim(dR("jr_etc19") & "")
            .Pulv = Trim(dR("jr_pulv") & "")
            .trustJinryo = Trim(dR("jr_etc23") & "")
            .jojeNotCalculate = Trim(dR("jr_etc24") & "")
            .notInfectSupervision = Trim(dR("jr_etc25") & "")
            .herbs = Trim(dR("jr_herbs"))

            If Trim(.Weibgu) = "1" Then
                .docJinchal = .IJinchal
                .docKind = itR.docKind
                .docMeonheo = itR.docMeonheo
            Else
                .docJinchal = Trim(dR("jr_etc9") & "")
                .docKind = Trim(dR("jr_etc10") & "")
                .docMeonheo = Trim(dR("jr_etc11") & "")
            End If

            ' A subject code whose numeric value is 0, including a blank one, is stored as "00".
            ' Both the subject code and the extended code are copied into skKwamok and exCode.
            If checkTrue And Trim(.Weibgu) = "1" And Trim(.Ymd) >= "20140801" Then
                '과목
                .Jr19 = doctorSKwamokSeek(.Jinchal, .Ymd, cdsR.baseDS)
                If Val(.Jr19) = 0 Then
                    .Jr19 = "00"
                End If
                .skKwamok = .Jr19

                .Jr20 = doctorExtendSeek(.Kwamok, .Jr19, cdsR.baseDS)
                .exCode = .Jr20
            End If

            ' ReIn stays "0" unless the weibgu is 1, in which case it is read from jr_rein.
            .ReIn = "0"
            If Trim(.Weibgu) = "1" Then
                .Chojae = ibwonDateChojaeSeek(dbName, jrTbl, .Saup, .Weibgu, .Chart, .Yuhyung, .Ymd, .Chojae, cdsR.jinryoDS)

                ' The trust lookup runs only when the row's flag is "0" and this saup's kSetup4
                ' setting is "Y". Jr13 is passed to the lookup.
                If Trim(.Etc15) = "0" And UCase(WorkRecords(.Saup).kSetup4) = "Y" Then
                    .Etc15 = ibwonTrustSeek(dbName, jrTbl, .Saup, .Weibgu, .Chart, .Yuhyung, .Ymd, .Jr13, Nothing)
                End If

                ' A stored "1" is kept; any other value is replaced by the lookup result.
                If Trim(.notInfectSupervision) <> "1" Then
                    .notInfectSupervision = ibwonInfectSeek(dbName, jrTbl, .Saup, .Weibgu, .Chart, .Yuhyung, .Ymd, Nothing)
                End If

                If checkTrue Then
                    .trustExist = ibwonTrustListSeek(dbName, jrTbl, .Saup, .Weibgu, .Chart, .Yuhyung, .Ymd, .Jr13, Nothing)
                End If

                ' When Setup208 is "Y", the date is on or after Setup209 and checkTrue is off,
                ' Toyak is replaced with the result of getIbwonNotWardFee for the same key and
                ' date.
                If UCase(WSREC.Setup208) = "Y" _
                        And Trim(.Ymd) >= Trim(WSREC.Setup209) And Not checkTrue Then
                    .Toyak = getIbwonNotWardFee(dbName, jrTbl, .Saup, .Weibgu, .Chart, .Yuhyung, .Ymd)
                End If

                .ReIn = Trim(dR("jr_rein") & "")
            End If

            ' These two columns are read for every row, whatever its weibgu.
            .NonConfront = Trim(dR("jr_etc26") & "")
            .disNumber = Trim(dR("jr_disnumber") & "")

        End With
        Return Result
    End Function

End Class
