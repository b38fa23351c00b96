' kibonRead fills a kibonRecord with unit prices, and hmCodeReset and hmCodeResetH reassign a
' jyRecord's hCode and mCode codes. When a DataSet with tables is passed, kibonRead hands the work
' to kibonReadDS. Otherwise it picks a code range from phamTrue and WSREC, queries the jk or hjk
' table for the newest row per code dated on or before Ymd, and indexes each price by the code's
' last three digits. After the loop it copies a few indices into named fields and overrides some
' slots. The two reset routines map jyEtc1 plus omCode or Jy40 onto new codes and stamp Gumsaymd
' with Ymd.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModCommon.clsCalcModule
Imports pelnodexVarSetup.clsVarSetupModule

Partial Public Class clsCalculate
    ''' <summary>
    ''' Returns a kibonRecord whose KiYs and YsKi arrays are indexed by the three-digit suffix of
    ''' each price code.
    ''' </summary>
    Public Function kibonRead(ByVal Saup As String, ByVal Ymd As String, ByVal Yuhyung As String,
                              Optional ByVal tHanbang As Boolean = False,
                              Optional ByVal phamTrue As Boolean = False, Optional ByVal baseDS As DataSet = Nothing) As kibonRecord
        Dim Code1 As String
        Dim Code2 As String
        Dim strSQL As String
        Dim Rds As MySqlDataReader
        Dim oKibon As kibonRecord
        Dim Code As Integer
        Dim tJk As String
        oKibon = New kibonRecord
        ' The table name goes into the SQL text as is, so it can only be one of these two
        ' literals.
        tJk = If(tHanbang = True, "hjk", "jk")
        ' A DataSet holding at least one table takes precedence, and the database query below is
        ' skipped entirely.
        If baseDS IsNot Nothing AndAlso baseDS.Tables.Count <> 0 Then
            '☆~☆☆~ITEM별단가일경우
            kibonRead = kibonReadDS(baseDS, Saup, Ymd, Yuhyung, tHanbang, phamTrue)
            Exit Function
        End If

        ' The bounds are compared as strings and include both ends, so each range spans the
        ' suffixes 001 to 999. A Local other than "M" uses the 91 range whatever CityYn holds.
        If phamTrue = True Then
            Code1 = "ZZZ90001"
            Code2 = "ZZZ90999"
        Else
            If UCase(WSREC.Local) = "M" Then
                If WSREC.CityYn = True Then
                    '☆~☆☆~일반도시
                    Code1 = "ZZZ92001"
                    Code2 = "ZZZ92999"
                Else
                    '☆~☆☆~일반지방
                    Code1 = "ZZZ93001"
                    Code2 = "ZZZ93999"
                End If
            Else
                Code1 = "ZZZ91001"
                Code2 = "ZZZ91999"
            End If
        End If

        With oKibon
            .Initialize()
        End With

        ' For each code, the subquery keeps only the row with the newest jk_ymd not after Ymd. For
        ' example, with rows dated 20240101 and 20250101 and Ymd 20240615, the 20240101 row is
        ' used. A Nothing Ymd is escaped as an empty string.
        strSQL = String.Format(" SELECT a.jk_code, a.jk_ymd, a.jk_bodanga, a.jk_jbdanga, a.jk_ildanga FROM {0} a 
                 WHERE a.jk_code >= '{1}' 
                   AND a.jk_code <= '{2}' 
                   AND a.jk_ymd = ( SELECT b.jk_ymd FROM {3} b WHERE a.jk_code = b.jk_code AND b.jk_ymd <= '{4}' ORDER BY b.jk_ymd DESC LIMIT 1 )
                 ORDER BY  a.jk_code ASC, a.jk_ymd DESC ", tJk, Code1, Code2, tJk, MySqlHelper.EscapeString(If(Ymd, "")))

        Rds = My_Reader(myCon, strSQL, WSREC.DBDir)
        ' With no rows, the freshly initialized record is returned, and jumDanga, yjumDanga and
        ' bjumDanga are never assigned.
        If Not Rds.HasRows Then
            Rds.Close()
            kibonRead = oKibon
            Exit Function
        End If

        Do While Rds.Read()
            Dim atJk As String
            atJk = Trim(CStr(Rds("jk_code") & ""))
            ' Codes longer than eight characters are skipped, so Right(..., 3) is the true suffix.
            ' For example, "ZZZ91114" gives index 114.
            If Len(atJk) > 8 Then Continue Do
            Code = Val(Right(atJk, 3))
            ' Rows arrive in ascending code order, so the first suffix above 300 means every
            ' remaining row is also out of range.
            If Code > 300 Then Exit Do

            ' Yuhyung "06" reads jk_ildanga, "07" reads jk_jbdanga, and any other value reads
            ' jk_bodanga. A blank or non-numeric cell leaves the slot at 0.
            Select Case Trim(Yuhyung)
                Case "06"
                    oKibon.KiYs(Code) = 0
                    If IsNumeric(Trim(CStr(Rds("jk_ildanga") & ""))) Then
                        oKibon.KiYs(Code) = CDec(Trim(CStr(Rds("jk_ildanga") & "")))
                    End If
                Case "07"
                    oKibon.KiYs(Code) = 0
                    If IsNumeric(Trim(CStr(Rds("jk_jbdanga") & ""))) Then
                        oKibon.KiYs(Code) = CDec(Trim(CStr(Rds("jk_jbdanga") & "")))
                    End If
                Case Else
                    oKibon.KiYs(Code) = 0
                    If IsNumeric(Trim(CStr(Rds("jk_bodanga") & ""))) Then
                        oKibon.KiYs(Code) = CDec(Trim(CStr(Rds("jk_bodanga") & "")))
                    End If
            End Select

            ' YsKi always takes jk_ildanga, whatever the Yuhyung is.
            oKibon.YsKi(Code) = 0
            If IsNumeric(Trim(CStr(Rds("jk_ildanga") & ""))) Then
                oKibon.YsKi(Code) = CDec(Trim(CStr(Rds("jk_ildanga") & "")))
            End If
        Loop
        Rds.Close()
        ' These copies are taken before the overrides below, so jumDanga keeps the queried 114
        ' value even when slot 114 is later replaced.
        oKibon.jumDanga = oKibon.KiYs(114)  '*'2021.02.29 액상 CTZ20200805002 임시요청
        oKibon.yjumDanga = oKibon.KiYs(282)  '*'2021.02.29 액상 CTZ20200805002 임시요청
        oKibon.bjumDanga = oKibon.KiYs(251)  '*' 요양병원 보호사 가산금 추가 2019년5원

        If phamTrue = False Then
            '2018년 1월 1일 이후 종업원 수당 허브병원 당직비로 바껴서 2017년까지는 종업원 수당을 강제로 선택 2018.01.09 부터 진행
            If tHanbang Then
                ' For the hjk table, slot 249 is made to mirror slot 221.
                oKibon.KiYs(249) = oKibon.KiYs(221)      '당직비 249 와 종업원 수당 221
            End If
            '2025년 1월 1일 이후 요양정신병원 정신급내과계열전문의 -요양정신병원 의사구분
            If Trim(Ymd) >= "20250101" Then
                If get요양정신병원(Saup) Then
                    ' When get요양정신병원(Saup) returns True, slot 114 takes the price at 282.
                    oKibon.KiYs(114) = oKibon.KiYs(282)
                End If
            End If
        End If
        kibonRead = oKibon
    End Function
   
    ''' <summary>
    ''' Sets mCode, and in a few branches hCode, from jyEtc1 and omCode. The fallback pads the first
    ''' digit of omCode to two places, so "45" becomes "04".
    ''' </summary>
    Private Sub hmCodeReset(ByRef ojyR As jyRecord, ByVal Ymd As String)
        '☆~☆☆~ 의금 진료 일경우
        If Trim(ojyR.jyEtc1) = "02" And Left(Trim(ojyR.omCode), 1) = "9" Then
            If Trim(ojyR.omCode) = "95" Then
                ojyR.hCode = "16"
                ojyR.mCode = "02"
            Else
                ojyR.hCode = "16"
                ojyR.mCode = "01"
            End If
        ElseIf Trim(ojyR.jyEtc1) = "08" Then '☆~☆☆~ 의금비 약제비 수가
            '☆~☆☆~ 1.요양기관 설정에 사46판정 약제 BAS 70 -> 34 셋팅 / 혈액제제 매출 입력에서 중성8<중성4로
            '☆~☆☆~ 2. 수가 항목과 수가 점수 다 34
            '☆~☆☆~ 3. 생성하면 대손상각비에 게좌가  감가상각비로간다 계정관리도 수정
            If Trim(ojyR.Yakgu) = "8" Then
                ojyR.mCode = "08"
            ElseIf Trim(ojyR.omCode) = "10" Or Trim(ojyR.omCode) = "11" Then
                ojyR.mCode = "01"
            ElseIf Trim(ojyR.omCode) = "20" Or Trim(ojyR.omCode) = "21" Or Trim(ojyR.omCode) = "51" Then
                ojyR.mCode = "02"
            ElseIf Trim(ojyR.omCode) = "30" Or Trim(ojyR.omCode) = "31" Or Trim(ojyR.omCode) = "32" Then
                ojyR.mCode = "03"
            ElseIf Trim(ojyR.omCode) = "40" Or Trim(ojyR.omCode) = "41" Then
                ojyR.mCode = "04"
            ElseIf Trim(ojyR.omCode) = "29" Then '수요약제 ald 2021년
                ojyR.mCode = "05"
            ElseIf Trim(ojyR.omCode) = "23" Then '보존약제
                ojyR.mCode = "02"
            Else
                ojyR.mCode = Format(myVal(Left(Trim(ojyR.omCode), 1)), "00")
            End If
        ElseIf Trim(ojyR.jyEtc1) = "09" Then '☆~☆☆~ 의금비 약제비 기기 재료 수가
            If Trim(ojyR.omCode) = "10" Or Trim(ojyR.omCode) = "11" Or Trim(ojyR.omCode) = "12" Then
                ojyR.mCode = "01"
            ElseIf Trim(ojyR.omCode) = "20" Or Trim(ojyR.omCode) = "21" Or Trim(ojyR.omCode) = "22" Or
                   Trim(ojyR.omCode) = "23" Or Trim(ojyR.omCode) = "24" Then
                ojyR.mCode = "02"
            ElseIf Trim(ojyR.omCode) = "30" Then
                ojyR.mCode = "03"
            Else
                ojyR.mCode = Format(myVal(Left(Trim(ojyR.omCode), 1)), "00")
            End If
        ElseIf Trim(ojyR.jyEtc1) = "10" Or Trim(ojyR.jyEtc1) = "11" Then '☆~☆☆~ 화학요법비 수가(201608추가)
            If Trim(ojyR.omCode) = "10" Or Trim(ojyR.omCode) = "11" Or Trim(ojyR.omCode) = "12" Or
               Trim(ojyR.omCode) = "13" Or Trim(ojyR.omCode) = "14" Then
                ojyR.mCode = "01"
            ElseIf Trim(ojyR.omCode) = "20" Or Trim(ojyR.omCode) = "21" Or Trim(ojyR.omCode) = "22" Then
                ojyR.mCode = "02"
            Else
                ojyR.mCode = Format(myVal(Left(Trim(ojyR.omCode), 1)), "00")
            End If
        ElseIf Trim(ojyR.jyEtc1) = "11" Then '☆~☆☆~ 방사선 촬영료
            ojyR.mCode = "01"
        ElseIf Trim(ojyR.jyEtc1) = "12" Then '☆~☆☆~ 방사선 치료료(CT CI CAG)
            ' For "12", an omCode starting with "2" gives "02", and anything else gives "01".
            If Left(Trim(ojyR.omCode), 1) = "2" Then
                ojyR.mCode = "02"
            Else
                ojyR.mCode = "01"
            End If
        ElseIf Trim(ojyR.jyEtc1) = "13" Then '☆~☆☆~ 저주파조직 절제술
            ojyR.hCode = "04"
            ojyR.mCode = "07"
        Else
            ojyR.mCode = Format(myVal(Left(Trim(ojyR.omCode), 1)), "00")
        End If
        ' Every branch ends by stamping Gumsaymd with Ymd.
        ojyR.Gumsaymd = Ymd
    End Sub
    
    ''' <summary>
    ''' Uses the same scheme as hmCodeReset but keys on Jy40. Type "03" with Jy40 "40" gives hCode
    ''' "15" and mCode "08". Type "04" with Yakgu "8" gives mCode "08".
    ''' </summary>
    Private Sub hmCodeResetH(ByRef ojyR As jyRecord, ByVal Ymd As String)
        '☆~☆☆~ 의금 진료 일경우
        If Trim(ojyR.jyEtc1) = "02" And Left(Trim(ojyR.Jy40), 1) = "9" Then
            If Trim(ojyR.Jy40) = "95" Then
                ojyR.hCode = "16"
                ojyR.mCode = "02"
            Else
                ojyR.hCode = "16"
                ojyR.mCode = "01"
            End If
        ElseIf Trim(ojyR.jyEtc1) = "03" And Trim(ojyR.Jy40) = "40" Then
            ojyR.hCode = "15"
            ojyR.mCode = "08"
        ElseIf Trim(ojyR.jyEtc1) = "04" And Trim(ojyR.Yakgu) = "8" Then
            ojyR.mCode = "08"
        Else
            ' The fallback pads the first digit of Jy40 to two places, for example "30" becomes
            ' "03".
            ojyR.mCode = Format(myVal(Left(Trim(ojyR.Jy40), 1)), "00")
        End If
        ojyR.Gumsaymd = Ymd
    End Sub
End Class
