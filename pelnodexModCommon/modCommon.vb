Option Strict Off
Option Explicit On

Imports Dapper
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure

Public Module modCommon

#Region "Settings"

    '-----------------------------------------------------------------------------------------*
    '* 기능 : 프로그램 설정 (the caller fills WSREC, WorkRecords and myCon before any calculation)
    '-----------------------------------------------------------------------------------------*
    Public Structure SuRec
        Public DBDir As String          ' base database, e.g. "cs2002"
        Public JinryoDir As String      ' prefix of the per-site Western databases ("jinryo" & Saup)
        Public MisDir As String         ' prefix of the per-site Oriental databases ("hjinryo" & Saup)
        Public EdiDir As String
        Public Local As String
        Public CityYn As Boolean
        Public HanbangYn As Boolean
        Public HanLocalYn As Boolean
        Public JungmyungPrt As String
        Public Yewe As String
        Public preCheckSite As String
        Public preCheckUsing As Boolean
        Public EncKey As String         ' key of the stored resident numbers (Encryptsql, DecryptValue)
        Public Setup4 As String
        Public Setup6 As String
        Public Setup9 As String
        Public Setup23 As String
        Public Setup35 As String
        Public Setup42 As String
        Public Setup50 As String
        Public Setup51 As String
        Public Setup58 As String
        Public Setup72 As String
        Public Setup84 As String
        Public Setup104 As String
        Public Setup105 As String
        Public Setup106 As String
        Public Setup122 As String
        Public Setup123 As String
        Public Setup124 As String
        Public Setup128 As String
        Public Setup154 As String
        Public Setup155 As String
        Public Setup163 As String
        Public Setup176 As String
        Public Setup185 As String
        Public Setup186 As String
        Public Setup189 As String
        Public Setup191 As String
        Public Setup202 As String
        Public Setup203 As String
        Public Setup204 As String
        Public Setup208 As String
        Public Setup209 As String
        Public Setup228 As String
        Public Setup238 As String
        Public Setup239 As String
        Public Setup249 As String
        Public Setup250 As String
    End Structure

    '* 사업장별 설정 : WorkRecords(Saup), Saup "01" reads slot 1
    Public Structure KwaSuRec
        Public Yoyangno As String
        Public Sahoiyn As String
        Public kSetup4 As String
        Public kSetup10 As String
        Public kSetup28 As String
    End Structure

    Public Structure BaseListSwitch
        Public 사용 As Boolean
    End Structure

    Public Structure BaseListRRecord
        Public 최대일투 As BaseListSwitch
        Public 수액항목용법적용 As BaseListSwitch
        Public 코로나19선별급여포함 As BaseListSwitch
        Public 코로나19비급여포함 As BaseListSwitch
    End Structure

    Public Structure BaseListCalcRecord
        Public 수기료산정안함_100 As Boolean
    End Structure

    Public Structure BaseListFeeRecord
        Public 산정안함 As Boolean
        Public 산정시점 As String       ' yyyymmdd from which the fee is charged again
    End Structure

    Public Structure BaseListDataRecord
        Public 계산 As BaseListCalcRecord
        Public 정신과협진조제료 As BaseListFeeRecord
    End Structure

    Public Class PelnodexLogger
        Public Function LoggingErrorAsync(ByVal ex As Exception) As Task
            WriteErrorLog(ex.Message & vbCrLf & ex.StackTrace)
            Return Task.CompletedTask
        End Function
    End Class

    Public Class PelnodexReference
        Public ReadOnly PelnodexLogs As New PelnodexLogger
    End Class

    Public WSREC As SuRec
    Public WorkRecords() As KwaSuRec
    Public myCon As MySqlConnection
    Public BaseListR As BaseListRRecord
    Public BaseListData As BaseListDataRecord
    Public ReadOnly Ref As New PelnodexReference

#End Region

#Region "Database access"

    Private Sub UseDatabase(ByVal con As MySqlConnection, ByVal dbName As String)
        If Trim(dbName) <> "" Then con.ChangeDatabase(dbName)
    End Sub

    Public Function My_SELECT(ByVal con As MySqlConnection, ByVal sql As String, ByVal dbName As String) As DataTable
        Dim dt As New DataTable
        UseDatabase(con, dbName)
        Using da As New MySqlDataAdapter(sql, con)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Function My_EXECUTE(ByVal con As MySqlConnection, ByVal sql As String, ByVal dbName As String) As Integer
        UseDatabase(con, dbName)
        Using cmd As New MySqlCommand(sql, con)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ' The caller closes the reader: the connection takes no other statement while it is open.
    Public Function My_Reader(ByVal con As MySqlConnection, ByVal sql As String, ByVal dbName As String) As MySqlDataReader
        UseDatabase(con, dbName)
        Dim cmd As New MySqlCommand(sql, con)
        Return cmd.ExecuteReader()
    End Function

    Public Function DpQuery(Of T)(ByVal con As MySqlConnection, ByVal sql As String, ByVal param As Object, ByVal dbName As String) As List(Of T)
        MapColumns(GetType(T))
        UseDatabase(con, dbName)
        Return con.Query(Of T)(sql, param).ToList()
    End Function

    Public Function DpQueryFirst(Of T)(ByVal con As MySqlConnection, ByVal sql As String, ByVal param As Object, ByVal dbName As String) As T
        MapColumns(GetType(T))
        UseDatabase(con, dbName)
        Return con.QueryFirstOrDefault(Of T)(sql, param)
    End Function

    Public Function DpQuerySingle(Of T)(ByVal con As MySqlConnection, ByVal sql As String, ByVal param As Object, ByVal dbName As String) As T
        MapColumns(GetType(T))
        UseDatabase(con, dbName)
        Return con.QuerySingleOrDefault(Of T)(sql, param)
    End Function

    ' Rows of a parameterised query, for the lookups below that read several columns.
    Private Function DpTable(ByVal con As MySqlConnection, ByVal sql As String, ByVal param As Object, ByVal dbName As String) As DataTable
        Dim dt As New DataTable
        UseDatabase(con, dbName)
        Using rdr = con.ExecuteReader(sql, param)
            dt.Load(rdr)
        End Using
        Return dt
    End Function

    Private ReadOnly mappedTypes As New HashSet(Of Type)

    ' A model property takes the column of its own name, or the column with the table prefix
    ' before it: bs_gubun fills Gubun.
    Private Sub MapColumns(ByVal t As Type)
        If Not t.IsClass OrElse t Is GetType(String) OrElse t Is GetType(Object) Then Exit Sub
        If Not mappedTypes.Add(t) Then Exit Sub
        SqlMapper.SetTypeMap(t, New CustomPropertyTypeMap(t, AddressOf ColumnProperty))
    End Sub

    Private Function ColumnProperty(ByVal t As Type, ByVal column As String) As PropertyInfo
        Dim flags As BindingFlags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase
        Dim p As PropertyInfo = t.GetProperty(column, flags)
        If p Is Nothing AndAlso column.Contains("_") Then
            p = t.GetProperty(column.Substring(column.IndexOf("_") + 1), flags)
        End If
        Return p
    End Function

    '-----------------------------------------------------------------------------------------*
    '* 기능 : 월별 테이블 확인/생성 (layout.<kind>_<prefix>, prefix = tableName without its digits)
    '-----------------------------------------------------------------------------------------*
    Public Function TableExist(ByVal con As MySqlConnection, ByVal kind As String, ByVal dbName As String, ByVal tableName As String, ByVal createIfMissing As Boolean) As Boolean
        Dim n As Long = DpQuerySingle(Of Long)(con, " SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = @dbName AND table_name = @tableName ",
                                               New With {dbName, tableName}, "")
        If n > 0 Then Return True
        If Not createIfMissing Then Return False
        TableCreate(con, kind, dbName, tableName)
        Return True
    End Function

    Public Sub TableCreate(ByVal con As MySqlConnection, ByVal kind As String, ByVal dbName As String, ByVal tableName As String)
        Dim prefix As String = Trim(tableName).TrimEnd("0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c)
        My_EXECUTE(con, " CREATE TABLE IF NOT EXISTS `" & dbName & "`.`" & Trim(tableName) & "` LIKE layout.`" & kind & "_" & prefix & "` ", "")
    End Sub

#End Region

#Region "Numbers, text and dates"

    '-----------------------------------------------------------------------------------------*
    '* 기능 : 반올림/절상/절사
    '* intPlace False : digits 는 소수 자리수 (RoundD(1.23456, 4) = 1.2346)
    '* intPlace True  : 10^digits 원 단위 (RoundD(1234, 1, True, "-") = 1230)
    '* mode "-" 절사, "+" 절상, 그 외 반올림; on the amount's size, so -15 half up gives -20
    '-----------------------------------------------------------------------------------------*
    Public Function RoundD(ByVal value As Double, Optional ByVal digits As Integer = 0, Optional ByVal intPlace As Boolean = False, Optional ByVal mode As String = "") As Double
        ' Decimal keeps 12345 * 0.2 at 2469 where Double gives 2469.0000000000005.
        Dim unit As Decimal = If(intPlace, CDec(10 ^ digits), CDec(10 ^ -digits))
        Dim x As Decimal = Math.Abs(CDec(value)) / unit
        Select Case mode
            Case "-"
                x = Decimal.Floor(x)
            Case "+"
                x = Decimal.Ceiling(x)
            Case Else
                x = Decimal.Floor(x + 0.5D)
        End Select
        Return Math.Sign(value) * CDbl(x * unit)
    End Function

    ' The same rounding on a Single.
    Public Function Round(ByVal value As Single, Optional ByVal digits As Integer = 0, Optional ByVal intPlace As Boolean = False, Optional ByVal mode As String = "") As Double
        Return RoundD(value, digits, intPlace, mode)
    End Function

    ' Val of anything: Nothing, DBNull and "" give 0.
    Public Function myVal(ByVal value As Object) As Double
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Return Val(value)
    End Function

    ' The text cut to maxBytes bytes (code page 949); 0 keeps it whole.
    Public Function GetStr(ByVal text As String, ByVal maxBytes As Integer) As String
        If maxBytes <= 0 Then Return text & ""
        Return HLeft(text, maxBytes, False)
    End Function

    ' 앞에 0 을 붙여준다: a code read back as a bare decimal (".5") gets its leading "0".
    Public Function NumFormat(ByVal code As String) As String
        Dim c As String = Trim(code & "")
        If c.StartsWith(".") AndAlso IsNumeric("0" & c) Then c = "0" & c
        Return c
    End Function

    Private Function Cp949() As System.Text.Encoding
        Return System.Text.Encoding.GetEncoding(949)
    End Function

    ' Length in bytes of code page 949: a Korean letter counts 2.
    Public Function HLen(ByVal text As String) As Integer
        Return Cp949().GetByteCount(text & "")
    End Function

    ' The first width bytes; a letter that does not fit whole is left out. With fill the result is
    ' padded with spaces to exactly width bytes, for the fixed-width records.
    Public Function HLeft(ByVal text As String, ByVal width As Integer, Optional ByVal fill As Boolean = True) As String
        Dim enc As System.Text.Encoding = Cp949()
        Dim sb As New System.Text.StringBuilder
        Dim used As Integer = 0
        For Each c As Char In text & ""
            Dim w As Integer = enc.GetByteCount(c.ToString())
            If used + w > width Then Exit For
            sb.Append(c)
            used += w
        Next
        If fill AndAlso used < width Then sb.Append(" "c, width - used)
        Return sb.ToString()
    End Function

    ' length bytes from byte position start (1-based), letters that lie wholly inside.
    Public Function HMid(ByVal text As String, ByVal start As Integer, ByVal length As Integer) As String
        Dim enc As System.Text.Encoding = Cp949()
        Dim sb As New System.Text.StringBuilder
        Dim pos As Integer = 1
        For Each c As Char In text & ""
            Dim w As Integer = enc.GetByteCount(c.ToString())
            If pos >= start AndAlso pos + w - 1 <= start + length - 1 Then sb.Append(c)
            pos += w
            If pos > start + length - 1 Then Exit For
        Next
        Return sb.ToString()
    End Function

    '* 주민번호로 만 나이 : 7th digit 1,2,5,6 born 19xx, 3,4,7,8 20xx, 9,0 18xx; "000" when unreadable
    Public Function NaiGaesan(ByVal Ymd As String, ByVal Jumin As String) As String
        Dim j As String = Replace(Trim(Jumin & ""), "-", "")
        If Len(j) < 7 Then Return "000"
        Dim century As String
        Select Case Mid(j, 7, 1)
            Case "3", "4", "7", "8"
                century = "20"
            Case "9", "0"
                century = "18"
            Case Else
                century = "19"
        End Select
        Return AgeCalculate(Ymd, century & Left(j, 6))
    End Function

    '* 생년월일(yyyymmdd)로 Ymd 현재 만 나이, three digits: "045"
    Public Function AgeCalculate(ByVal Ymd As String, ByVal birthDay As String) As String
        Dim b As String = Replace(Trim(birthDay & ""), "-", "")
        Dim d As String = Replace(Trim(Ymd & ""), "-", "")
        If Len(b) < 8 Or Len(d) < 8 Then Return "000"
        Dim age As Integer = Val(Left(d, 4)) - Val(Left(b, 4))
        If Mid(d, 5, 4) < Mid(b, 5, 4) Then age -= 1
        If age < 0 Then age = 0
        Return Format(age, "000")
    End Function

    '* 해당월 일수, two digits: (2024, 2) gives "29"
    Public Function NalsuGaesan2(ByVal year As Integer, ByVal month As Integer) As String
        Return Format(Date.DaysInMonth(year, month), "00")
    End Function

    '* 해당월 몇째주 (weeks start on Sunday): "2024-03-09" gives "2"
    Public Function weekOfMonthFromDate(ByVal dateText As String) As String
        Dim d As Date = CDate(dateText)
        Return CStr(DateDiff(DateInterval.WeekOfYear, New Date(d.Year, d.Month, 1), d, FirstDayOfWeek.Sunday) + 1)
    End Function

    '* 주민번호 7번째 자리 : odd "M", even "F"
    Public Function sexSeek(ByVal Jumin As String) As String
        Dim j As String = Replace(Trim(Jumin & ""), "-", "")
        If Len(j) < 7 OrElse Not IsNumeric(Mid(j, 7, 1)) Then Return ""
        Return If(Val(Mid(j, 7, 1)) Mod 2 = 1, "M", "F")
    End Function

    '* 주민번호 검증번호 : weights 2..9,2..5 over the first 12 digits; foreigners (5 to 8) use 13 - sum mod 11
    Public Function isJuminValidate(ByVal Jumin As String) As Boolean
        Dim j As String = Replace(Trim(Jumin & ""), "-", "")
        If Not j Like "#############" Then Return False
        Dim weights As String = "234567892345"
        Dim sum As Integer = 0
        For i As Integer = 1 To 12
            sum += Val(Mid(j, i, 1)) * Val(Mid(weights, i, 1))
        Next
        Dim check As Integer
        If Mid(j, 7, 1) >= "5" And Mid(j, 7, 1) <= "8" Then
            check = (13 - sum Mod 11) Mod 10
        Else
            check = (11 - sum Mod 11) Mod 10
        End If
        Return check = Val(Mid(j, 13, 1))
    End Function

    ' icon 1 shows the information sign.
    Public Function Msg(ByVal text As String, ByVal buttons As MessageBoxButtons, ByVal icon As Integer, ByVal title As String) As DialogResult
        Return MessageBox.Show(text, title, buttons, If(icon = 1, MessageBoxIcon.Information, MessageBoxIcon.None))
    End Function

    '* 에러로그 : errlog.txt in the program's folder; show also puts the message on screen
    Public Sub ErrLog2(ByVal message As String, Optional ByVal show As Boolean = False)
        WriteErrorLog(message)
        If show Then MessageBox.Show(message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub WriteErrorLog(ByVal text As String)
        IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "errlog.txt"),
                              Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & text & vbCrLf)
    End Sub

    '-----------------------------------------------------------------------------------------*
    '* 주민번호 암호화 : enctype "1" rows hold HEX(AES_ENCRYPT(number, WSREC.EncKey)) (MariaDB's
    '* AES-128-ECB), any other enctype the plain number. Encryptsql writes that form, Decryptsql
    '* selects the stored text under its alias and DecryptValue decodes it by the row's enctype.
    '-----------------------------------------------------------------------------------------*
    Public Function Encryptsql(ByVal value As String) As String
        Return "HEX(AES_ENCRYPT('" & MySqlHelper.EscapeString(value & "") & "', '" & MySqlHelper.EscapeString(WSREC.EncKey & "") & "'))"
    End Function

    Public Function Decryptsql(ByVal column As String, ByVal aliasName As String) As String
        Return column & " AS " & aliasName
    End Function

    Public Function DecryptValue(ByVal value As String, ByVal encType As String) As String
        If Trim(encType) <> "1" OrElse Trim(value) = "" Then Return value
        Dim data As Byte() = New Byte(Len(Trim(value)) \ 2 - 1) {}
        For i As Integer = 0 To data.Length - 1
            data(i) = Convert.ToByte(Mid(Trim(value), i * 2 + 1, 2), 16)
        Next
        ' MariaDB folds the key into 16 bytes with XOR.
        Dim key(15) As Byte
        Dim k As Byte() = System.Text.Encoding.UTF8.GetBytes(WSREC.EncKey & "")
        For i As Integer = 0 To k.Length - 1
            key(i Mod 16) = key(i Mod 16) Xor k(i)
        Next
        Using aes = System.Security.Cryptography.Aes.Create()
            aes.Mode = System.Security.Cryptography.CipherMode.ECB
            aes.Padding = System.Security.Cryptography.PaddingMode.PKCS7
            aes.Key = key
            Using dec = aes.CreateDecryptor()
                Return System.Text.Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Using
    End Function

    ' Loads fileName from the program's folder and creates className (its name or full name).
    Public Function DllReflection(ByVal fileName As String, ByVal className As String) As Object
        Dim asm As Assembly = Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName))
        Dim t As Type = asm.GetTypes().First(Function(x) x.Name = className OrElse x.FullName = className)
        Return Activator.CreateInstance(t)
    End Function

#End Region

#Region "Lookups"

    ' A doctor row applies from doctor_ymd up to doctor_jungji when that is set; the newest wins.
    Private Const DoctorOnDate As String = " FROM doctor WHERE doctor_code = @Jinchal " &
        " AND ((doctor_jungji = '' AND doctor_ymd <= @Ymd) OR (doctor_jungji <> '' AND doctor_ymd <= @Ymd AND doctor_jungji >= @Ymd)) " &
        " ORDER BY doctor_ymd DESC "

    '-----------------------------------------------------------------------------------------*
    '* 기능 : 병상이력(bsh)에서 Ymd 현재 담당의
    '* 특성 : the admission's latest bed move on or before Ymd; "" and the outputs untouched when
    '*        there is none. bedDay counts that bed's days, its first day being 1. ibwonDS, when
    '*        it holds the chart's "bsh" table, is read instead of the database.
    '-----------------------------------------------------------------------------------------*
    Public Function bshJinchalSeek(ByVal con As MySqlConnection, ByVal Chart As String, ByVal Ibymd As String, ByVal Ymd As String, ByVal Bscode As String,
                                   Optional ByRef bedYmd As String = "", Optional ByRef bedTime As String = "",
                                   Optional ByRef bedReason As String = "", Optional ByRef bedReasonText As String = "",
                                   Optional ByRef bedDay As String = "", Optional ByRef notDeferBed As String = "",
                                   Optional ByVal ibwonDS As DataSet = Nothing) As String
        Dim dt As DataTable
        If ibwonDS IsNot Nothing AndAlso ibwonDS.Tables.Contains("bsh") Then
            dt = ibwonDS.Tables("bsh")
        Else
            dt = DpTable(con, " SELECT * FROM bsh WHERE bsh_chart = @Chart AND bsh_ibymd = @Ibymd ", New With {Chart, Ibymd}, WSREC.DBDir)
        End If
        Dim rows As DataRow() = dt.Select("bsh_chart = '" & Replace(Chart & "", "'", "''") & "' AND bsh_ibymd = '" & Replace(Ibymd & "", "'", "''") &
                                          "' AND bsh_ymd <= '" & Replace(Ymd & "", "'", "''") & "'", "bsh_ymd DESC, bsh_auto DESC")
        If rows.Length = 0 Then Return ""
        With rows(0)
            bedYmd = Trim(.Item("bsh_ymd") & "")
            bedTime = Trim(.Item("bsh_time") & "")
            bedReason = Trim(.Item("bsh_etc1") & "")
            bedReasonText = Trim(.Item("bsh_etc2") & "")
            notDeferBed = Trim(.Item("bsh_etc3") & "")
            bedDay = CStr(DateDiff(DateInterval.Day, CDate(Format(myVal(bedYmd), "0000-00-00")), CDate(Format(myVal(Ymd), "0000-00-00"))) + 1)
            Return Trim(.Item("bsh_jinchal") & "")
        End With
    End Function

    '* 의사 면허종류와 면허번호 (and name and department); False and the outputs untouched when no doctor row applies
    Public Function JinchalCheck2(ByVal Jinchal As String, ByVal Ymd As String, ByRef docKind As String, ByRef docMeonheo As String,
                                  Optional ByRef docMyung As String = "", Optional ByRef docKwamok As String = "") As Boolean
        Dim dt As DataTable = DpTable(myCon, " SELECT doctor_dockind, doctor_docmeonheo, doctor_myung, doctor_kwamok " & DoctorOnDate,
                                      New With {Jinchal, Ymd}, WSREC.DBDir)
        If dt.Rows.Count = 0 Then Return False
        docKind = Trim(dt.Rows(0)("doctor_dockind") & "")
        docMeonheo = Trim(dt.Rows(0)("doctor_docmeonheo") & "")
        docMyung = Trim(dt.Rows(0)("doctor_myung") & "")
        docKwamok = Trim(dt.Rows(0)("doctor_kwamok") & "")
        Return True
    End Function

    '* 의사 진료과목, "" when no doctor row applies
    Public Function doctorKwamokSeek(ByVal Jinchal As String, ByVal Ymd As String) As String
        Return Trim(DpQueryFirst(Of String)(myCon, " SELECT doctor_kwamok " & DoctorOnDate, New With {Jinchal, Ymd}, WSREC.DBDir) & "")
    End Function

    '* 코드명 (kt), "" when the code is not there
    Public Function ktMyungSeek(ByVal code As String) As String
        Return Trim(DpQueryFirst(Of String)(myCon, " SELECT kt_myung FROM kt WHERE kt_code = @code ", New With {code}, WSREC.DBDir) & "")
    End Function

    '* 용법명 : yb, or hyb for Oriental medicine, by claim item (hCode) and usage code
    Public Function YongbupNameSeek(ByVal con As MySqlConnection, ByVal hCode As String, ByVal Yongbup As String, ByVal Wecode As String, ByVal hanbang As Boolean) As String
        If Trim(Yongbup) = "" Then Return ""
        Dim sql As String = " SELECT yb_myung FROM " & If(hanbang, "hyb", "yb") & " WHERE yb_hcode = @hCode AND yb_code = @Yongbup "
        Return Trim(DpQueryFirst(Of String)(con, sql, New With {.hCode = Trim(hCode & ""), .Yongbup = Trim(Yongbup)}, WSREC.DBDir) & "")
    End Function

    '* 사업장명 (jh); bUcharge gets the employer's discount rate, "0" when none
    Public Function SaupkihoNameSeek(ByVal con As MySqlConnection, ByVal SaupKiho As String, Optional ByRef bUcharge As String = "0") As String
        Dim dt As DataTable = DpTable(con, " SELECT jh_myung, jh_ucharge FROM jh WHERE jh_saupkiho = @SaupKiho ", New With {SaupKiho}, WSREC.DBDir)
        If dt.Rows.Count = 0 Then
            bUcharge = "0"
            Return ""
        End If
        bUcharge = Trim(dt.Rows(0)("jh_ucharge") & "")
        Return Trim(dt.Rows(0)("jh_myung") & "")
    End Function

    Public Function SaupkihoNameSeek2(ByVal con As MySqlConnection, ByVal SaupKiho As String, Optional ByRef bUcharge As String = "0") As String
        Return SaupkihoNameSeek(con, SaupKiho, bUcharge)
    End Function

    '* 위탁/수탁기관(dp)의 요양기관기호
    Public Function dpYoyangkihoSeek(ByVal dpGubun As String, ByVal dpCode As String) As String
        Return Trim(DpQueryFirst(Of String)(myCon, " SELECT dp_yoyangkiho FROM dp WHERE dp_gubun = @dpGubun AND dp_code = @dpCode ",
                                            New With {dpGubun, dpCode}, WSREC.DBDir) & "")
    End Function

    '-----------------------------------------------------------------------------------------*
    '* 기능 : 수가코드별 점수당단가
    '* 특성 : KiYs114 is the day's point value, which from 20250101 a 요양정신병원 takes from the
    '*        inpatient slot; codes flagged onlyMedicalJumsu keep the table's own value jumDanga.
    '-----------------------------------------------------------------------------------------*
    Public Function getJumdangaFromCode(ByVal Ymd As String, ByVal is요양정신병원 As Boolean, ByVal onlyMedicalJumsu As String, ByVal KiYs114 As Double, ByVal jumDanga As Double) As Double
        If Trim(Ymd) >= "20250101" AndAlso is요양정신병원 AndAlso Trim(onlyMedicalJumsu) = "1" AndAlso jumDanga > 0 Then Return jumDanga
        Return KiYs114
    End Function

    '* 토요일 진찰료 가산 : from 20131001 a Saturday visit outside Local "M", unless already surcharged as a holiday (Ghyn)
    Public Function isSaturdayJinchal(ByRef adR As calculateDateRecord, ByRef itR As ittRecord) As Boolean
        If UCase(WSREC.Local) = "M" OrElse Trim(adR.jrR.Ymd) < "20131001" OrElse UCase(Trim(adR.swR.Ghyn)) = "Y" Then Return False
        Return Weekday(CDate(Format(myVal(adR.jrR.Ymd), "0000-00-00")), FirstDayOfWeek.Sunday) = vbSaturday
    End Function

    '* 자보사기호 등록여부 (jabo)
    Public Function jaboKihoExist(ByVal jaboKiho As String) As Boolean
        Return DpQuerySingle(Of Long)(myCon, " SELECT COUNT(*) FROM jabo WHERE jabo_kiho = @jaboKiho ", New With {.jaboKiho = Trim(jaboKiho & "")}, WSREC.DBDir) > 0
    End Function

    '-----------------------------------------------------------------------------------------*
    '* 기능 : 오류예외(eel) 등록여부 : an entry for the chart, type and error code; a Jy or ysCode
    '*        given narrows it to entries stored with that value, and an entry stored with a
    '*        blank one covers them all.
    '-----------------------------------------------------------------------------------------*
    Public Function eelExist(ByVal Chart As String, ByVal Yuhyung As String, ByVal errorCode As String,
                             Optional ByVal Jy As String = "", Optional ByVal ysCode As String = "") As Boolean
        Dim sql As String = " SELECT COUNT(*) FROM eel WHERE eel_chart = @Chart AND eel_yuhyung = @Yuhyung AND eel_code = @errorCode " &
                            " AND (@Jy IN ('', '0') OR eel_jy IN ('', @Jy)) AND (@ysCode = '' OR eel_yscode IN ('', @ysCode)) "
        Return DpQuerySingle(Of Long)(myCon, sql, New With {Chart, Yuhyung, errorCode, .Jy = Trim(Jy & ""), .ysCode = Trim(ysCode & "")}, WSREC.DBDir) > 0
    End Function

    '-----------------------------------------------------------------------------------------*
    '* 기능 : 수식 계산 : the fee code's formula names its values as [value] (the daily dose, or
    '*        its time form), [haesu], [fixed], [basedose] and [adddose]; valueFromFormula puts
    '*        the numbers in and formulaCalcFromSql has the server work the expression out.
    '-----------------------------------------------------------------------------------------*
    Public Function valueFromFormula(ByVal formula As String, ByVal value As Double, ByVal Haesu As Double, ByVal Fixed As Double, ByVal baseDose As Double, ByVal addDose As Double) As String
        Dim f As String = formula & ""
        f = Replace(f, "[value]", SqlNumber(value), , , CompareMethod.Text)
        f = Replace(f, "[haesu]", SqlNumber(Haesu), , , CompareMethod.Text)
        f = Replace(f, "[fixed]", SqlNumber(Fixed), , , CompareMethod.Text)
        f = Replace(f, "[basedose]", SqlNumber(baseDose), , , CompareMethod.Text)
        f = Replace(f, "[adddose]", SqlNumber(addDose), , , CompareMethod.Text)
        Return f
    End Function

    Private Function SqlNumber(ByVal x As Double) As String
        Return "(" & x.ToString(Globalization.CultureInfo.InvariantCulture) & ")"
    End Function

    ' NULL (a division by zero) gives 0.
    Public Function formulaCalcFromSql(ByVal expr As String) As Double
        Using cmd As New MySqlCommand(" SELECT " & expr, myCon)
            Return myVal(cmd.ExecuteScalar())
        End Using
    End Function

    '* 시간 일투 : hours.minutes to hours, 1.30 gives 1.5
    Public Function timeIltoCalculation(ByVal Ilto As Double) As Double
        Dim hours As Decimal = Decimal.Truncate(CDec(Ilto))
        Dim minutes As Decimal = (CDec(Ilto) - hours) * 100
        Return CDbl(hours + minutes / 60)
    End Function

#End Region

End Module
