' Validates a patient's personal and insurance record and maps a database row onto a patient
' record. injukReadFromChart has two modes. When checkTrue is False it is interactive: it shows a
' message box for the first missing item it finds. When checkTrue is True it runs as a batch
' check: every rule runs in turn and each failing rule appends its code to errorCodes through
' errorCodeMerge, so one call can report several codes. wjReadFromRs copies one DataRow into a
' wjRecord, decrypting the resident number and filling alias fields from the generic Etc columns.
Imports Microsoft.VisualBasic.FileIO
Imports MySql.Data.MySqlClient
Imports System.Math
Imports System.Windows.Forms
Imports pelnodexRefInterface
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModCommon
Imports pelnodexModels.clsModels

Partial Public Class clsCalculate
    Public Function injukReadFromChart(ByRef wjR As wjtRecord, ByVal Chart As String, ByVal Yuhyung As String,
                    ByVal Ymd As String, Optional ByVal checkTrue As Boolean = False, Optional ByRef errorCodes As String = "",
                    Optional notJuminCheck As Boolean = False, Optional dbGubun As String = "", Optional ByVal dbSDE As String = "",
                    Optional dbYm As String = "") As String
        ' errorCodes is ByRef, so it is cleared here so that codes from an earlier call are not
        ' carried over.
        errorCodes = ""

        ' A failed lookup yields code 22 in both modes. A message box appears only in interactive
        ' mode when NONMSGBOX is False.
        If TryGetWjtRecord(wjR, Chart, Yuhyung, Ymd, dbYm) = False Then
            If checkTrue = False Then
                If NONMSGBOX = False Then
                    Call Msg("인적사항이 없습니다. 확인하세요.", MessageBoxButtons.OK, 1, "")
                End If
            End If
            errorCodes = errorCodeMerge(errorCodes, "22", "", "", "", "")
            ' The result is a String, so these Boolean assignments reach the caller as the text
            ' "True" or "False".
            injukReadFromChart = False
        Else
            injukReadFromChart = True
            If checkTrue = False Then
                ' The ElseIf chain stops at the first missing item: type, then resident number,
                ' then the type-05 class, then the business code. When NONMSGBOX is True, none of
                ' these checks can turn the result False.
                If Trim(wjR.Yuhyung) = "" Then
                    If NONMSGBOX = False Then
                        Call Msg("유형이 없습니다. 확인하세요.", MessageBoxButtons.OK, 1, "")
                        injukReadFromChart = False
                    End If

                ElseIf Trim(wjR.jumin) = "" Then
                    If NONMSGBOX = False Then
                        Call Msg("주민번호가 없습니다. 확인하세요.", MessageBoxButtons.OK, 1, "")
                        injukReadFromChart = False
                    End If
                ElseIf Trim(wjR.Yuhyung) = "05" And NONMSGBOX = False And Trim(wjR.Jongbl) = "" Then
                    If NONMSGBOX = False Then
                        Call Msg("의료급여 종별이 없습니다. 확인하세요.", MessageBoxButtons.OK, 1, "")
                        injukReadFromChart = False
                    End If

                ElseIf Trim(wjR.Yuhyung) <> "04" And NONMSGBOX = False And Trim(wjR.SaupKiho) = "" Then
                    If NONMSGBOX = False Then
                        Call Msg("사업장기호가 없습니다.확인하세요.", MessageBoxButtons.OK, 1, "")
                        injukReadFromChart = False
                    End If
                End If
            Else
                ' wjR is ByRef, so replacing Suname with cSuname here also changes the caller's
                ' record.
                If Trim(wjR.cSuname) <> "" Then
                    wjR.Suname = wjR.cSuname
                End If
                If Trim(wjR.Suname) = "" Then
                    errorCodes = errorCodeMerge(errorCodes, "01", "", "", "", "")
                    injukReadFromChart = False
                End If

                ' The resident number must be exactly 13 numeric characters. When dbGubun is "C"
                ' (compared case-insensitively), codes 02 and 31 are skipped.
                If Trim(wjR.jumin) = "" Or IsNumeric(wjR.jumin) = False Or Not (Len(wjR.jumin) = 13) Then
                    If UCase(dbGubun) <> "C" Then
                        errorCodes = errorCodeMerge(errorCodes, "02", "", "", "", "")
                        injukReadFromChart = False
                    End If
                End If
                ' AndAlso means isJuminValidate is not called when notJuminCheck is True. Code 31
                ' is also dropped when eelExist returns True for this chart and type.
                If notJuminCheck = False AndAlso isJuminValidate(wjR.jumin) = False Then
                    If UCase(dbGubun) <> "C" Then
                        If eelExist(wjR.Chart, wjR.Yuhyung, "31") = False Then
                            errorCodes = errorCodeMerge(errorCodes, "31", "", "", "", "")
                            injukReadFromChart = False
                        End If
                    End If
                End If
                'saupokiho check
                If wjR.Yuhyung <> "04" And Trim(wjR.SaupKiho) = "" Or Len(wjR.SaupKiho) > 11 Then
                    errorCodes = errorCodeMerge(errorCodes, "03", "", "", "", "")
                    injukReadFromChart = False
                End If
                ' For type 05 the business code must be exactly 7 characters. This can add code 40
                ' alongside 03.
                If wjR.Yuhyung = "05" And Not Len(wjR.SaupKiho) = 7 Then
                    errorCodes = errorCodeMerge(errorCodes, "40", "", "", "", "")
                    injukReadFromChart = False
                End If

                'secondGubun check
                If wjR.Yuhyung = "05" And (IsNumeric(wjR.Jongbl) = False Or Trim(wjR.Jongbl) < "0" Or Trim(wjR.Jongbl) > "9") Then
                    errorCodes = errorCodeMerge(errorCodes, "04", "", "", "", "")
                    injukReadFromChart = False
                End If
                'Yuhyung auto check
                If Trim(wjR.Yuhyung) = "" Or Trim(wjR.Yuhyung) > "09" Then
                    errorCodes = errorCodeMerge(errorCodes, "05", "", "", "", "")
                    injukReadFromChart = False
                End If
                ' Types 07 and 08 are exempt from needing the name checked for code 11.
                If Trim(wjR.Piboname) = "" And (wjR.Yuhyung <> "07" And wjR.Yuhyung <> "08") Then
                    errorCodes = errorCodeMerge(errorCodes, "11", "", "", "", "")
                    injukReadFromChart = False
                End If

                ' Inside the parentheses, And binds first: the check fails when the value is
                ' longer than 13, or when it is non-empty and not numeric after dashes are
                ' removed. For example, "123-456" becomes "123456" and passes.
                If wjR.Yuhyung <> "05" AndAlso (Len(wjR.Jungno) > 13 Or Trim(wjR.Jungno) <> "" And
                  IsNumeric(Replace(wjR.Jungno, "-", "")) = False) Then
                    errorCodes = errorCodeMerge(errorCodes, "25", "", "", "", "")
                    injukReadFromChart = False
                End If

                'idno check
                If Trim(wjR.Yuhyung) = "05" And Trim(wjR.Wj2) = "1" And (Trim(wjR.Wj3) = "" Or Not (Len(wjR.Wj3) = 13) Or Not (IsNumeric(wjR.Wj3))) Then
                    errorCodes = errorCodeMerge(errorCodes, "33", "", "", "", "")
                    injukReadFromChart = False
                End If

                ' These extra checks run only when dbSDE is "E" (any case) and the type is 08.
                If UCase(dbSDE) = "E" And Trim(wjR.Yuhyung) = "08" Then
                    If Trim(wjR.Sungkiho) = "" Then
                        errorCodes = errorCodeMerge(errorCodes, "62", "", "", "", "")
                        injukReadFromChart = False
                    End If
                    If Trim(wjR.Upchemyung) = "" Then
                        errorCodes = errorCodeMerge(errorCodes, "60", "", "", "", "")
                        injukReadFromChart = False
                    End If
                    ' myVal turns the value into a number. The "0000-00-00" format then splits an
                    ' 8-digit number into a dashed 4-2-2 string for IsDate to test. A blank or
                    ' malformed value fails and adds code 61.
                    If IsDate(Format(myVal(wjR.Sagoymd), "0000-00-00")) = False Then
                        errorCodes = errorCodeMerge(errorCodes, "61", "", "", "", "")
                        injukReadFromChart = False
                    End If
                End If
                ' dbYm is compared as text against a six-digit year-month. Type 07 with business
                ' code "88" is handled separately below with code 170.
                If Trim(wjR.Yuhyung) = "07" And Trim(dbYm) >= "201307" And Trim(wjR.SaupKiho) <> "88" Then
                    If Trim(wjR.acceptNO) = "" Or HLen(wjR.acceptNO) > 30 Then
                        errorCodes = errorCodeMerge(errorCodes, "300", "", "", "", "")
                        injukReadFromChart = False
                    End If
                    If Trim(wjR.vouchNO) = "" Or HLen(wjR.vouchNO) > 17 Then
                        errorCodes = errorCodeMerge(errorCodes, "301", "", "", "", "")
                        injukReadFromChart = False
                    End If
                    ' The value must be exactly two characters long and have a numeric value of at
                    ' least 1.
                    If Trim(wjR.jaboKiho) = "" Or Val(wjR.jaboKiho) < 1 Or Len(wjR.jaboKiho) <> 2 Then
                        errorCodes = errorCodeMerge(errorCodes, "302", "", "", "", "")
                        injukReadFromChart = False
                    End If
                    ' This runs even when code 302 has already been added, so an empty value can
                    ' raise both 302 and 303.
                    If Not jaboKihoExist(wjR.jaboKiho) Then
                        errorCodes = errorCodeMerge(errorCodes, "303", "", "", "", "")
                        injukReadFromChart = False
                    End If
                End If
                ' These two fixed code pairs always fail, with their own codes.
                If Trim(wjR.Yuhyung) = "07" And Trim(wjR.SaupKiho) = "88" Then
                    errorCodes = errorCodeMerge(errorCodes, "170", "", "", "", "")
                    injukReadFromChart = False
                End If
                If Trim(wjR.Yuhyung) = "08" And Trim(wjR.SaupKiho) = "99" Then
                    errorCodes = errorCodeMerge(errorCodes, "180", "", "", "", "")
                    injukReadFromChart = False
                End If
            End If
        End If

    End Function


    ''' <summary>
    ''' Builds a new wjRecord from one DataRow, trimming each text column. Appending "" turns a
    ''' DBNull column into an empty string before Trim.
    ''' </summary>
    Public Function wjReadFromRs(dR As DataRow) As wjRecord
        Dim wjR As New wjRecord
        With wjR
            .Initialize()

            ' Auto and ptSeq are assigned without the "" append, so they take the column value as
            ' it is.
            .Auto = dR("wj_auto")
            .Chart = Trim(dR("wj_chart") & "")
            .Suname = Trim(dR("wj_suname") & "")
            .cSuname = Trim(dR("wj_csuname") & "")
            ' A non-empty cSuname replaces Suname, matching the name rule in injukReadFromChart.
            If Trim(.cSuname) <> "" Then
                .Suname = .cSuname
            End If
            ' The stored resident number is decrypted using the encryption type read from the same
            ' row. That type is also kept in encType below.
            .Jumin = DecryptValue(Trim(dR("wjjumin") & ""), Trim(dR("wj_enctype") & ""))
            .Tel = Trim(dR("wj_tel") & "")
            .Post = Trim(dR("wj_post") & "")
            .Bunji = Trim(dR("wj_bunji") & "")
            .Gongje = Trim(dR("wj_gongje") & "")
            .Fymd = Trim(dR("wj_fymd") & "")
            .Lymd = Trim(dR("wj_lymd") & "")
            .Chamgo = Trim(dR("wj_chamgo") & "")
            .Rtf = Trim(dR("wj_rtf") & "")
            .Kwamok = Trim(dR("wj_kwamok") & "")
            .Jinchal = Trim(dR("wj_jinchal") & "")
            .Xray = Trim(dR("wj_xray") & "")
            .ibDC = Trim(dR("wj_ibdc") & "")
            .weDC = Trim(dR("wj_wedc") & "")
            .Mansung = Trim(dR("wj_mansung") & "")
            .USERNAME = Trim(dR("wj_username") & "")
            .hpTel = Trim(dR("wj_hptel") & "")
            .Email = Trim(dR("wj_email") & "")
            .Hanbang = Trim(dR("wj_hanbang") & "")
            .Etc1 = Trim(dR("wj_etc1") & "")
            .Etc2 = Trim(dR("wj_etc2") & "")
            .Etc3 = Trim(dR("wj_etc3") & "")
            .Um = Trim(dR("wj_um") & "")
            .Black = Trim(dR("wj_black") & "")
            .Memo = Trim(dR("wj_memo") & "")
            .Wekuk = Trim(dR("wj_wekuk") & "")
            .birthDay = Trim(dR("wj_birthday") & "")
            .Etc4 = Trim(dR("wj_etc4") & "")
            .Etc5 = Trim(dR("wj_etc5") & "")
            .Etc6 = Trim(dR("wj_etc6") & "")
            .Etc7 = Trim(dR("wj_etc7") & "")
            .Etc8 = Trim(dR("wj_etc8") & "")

            .ptSeq = dR("wj_ptseq")
            .Juso = Trim(dR("wj_juso") & "")
            .Etc9 = Trim(dR("wj_etc9") & "")
            .Etc10 = Trim(dR("wj_etc10") & "")
            .Etc11 = Trim(dR("wj_etc11") & "")
            .Etc12 = Trim(dR("wj_etc12") & "")
            .Etc13 = Trim(dR("wj_etc13") & "")
            .Etc14 = Trim(dR("wj_etc14") & "")
            .Etc15 = Trim(dR("wj_etc15") & "")
            .encType = Trim(dR("wj_enctype") & "")
            .Sex = Trim(dR("wj_sex") & "")
            ' These alias fields copy Etc values that were already read above. They must stay
            ' after those assignments, or they would hold whatever Initialize left.
            .bigupChk = .Etc1
            .Marry = .Etc2
            .motherJumin = .Etc3
            .motherName = .Etc6
            .Pregnant = .Etc7
            .Etc21 = Trim(dR("wj_etc21") & "")
            .patientIndex = .Etc21


        End With
        wjReadFromRs = wjR
    End Function

End Class
