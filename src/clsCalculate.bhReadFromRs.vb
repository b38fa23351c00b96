Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Builds one bhRecord from a row: each text column is joined with "" so that a DBNull becomes
    ''' an empty string, and is then trimmed; the two numeric columns go through CDbl and so need
    ''' non-null values.
    ''' </summary>
    Public Function bhReadFromRs(ByVal dR As System.Data.DataRow) As bhRecord

        Dim tmpRec As bhRecord

        tmpRec = New bhRecord

        With tmpRec
            ' Initialize runs first, so any field not read from the row keeps whatever Initialize
            ' gives it.
            .Initialize
            .Auto = CDbl(dR.Item("bh_auto"))
            .wjAuto = CDbl(dR.Item("bh_wjauto"))
            .Chart = Trim((dR.Item("bh_chart") & ""))
            .Chymd = Trim((dR.Item("bh_chymd") & ""))
            .Yuhyung = Trim((dR.Item("bh_yuhyung") & ""))
            .saupKiho = Trim((dR.Item("bh_saupkiho") & ""))
            .Kwange = Trim((dR.Item("bh_kwange") & ""))

            .Piboname = Trim((dR.Item("bh_piboname") & ""))
            ' The value is decrypted with the row's own bh_enctype, which is also stored in
            ' encType below.
            .Pibojumin = modCommon.DecryptValue(Trim(dR.Item("bhpibojumin") & ""), Trim(dR.Item("bh_enctype") & ""))

            .Jungno = Trim((dR.Item("bh_jungno") & ""))
            .Jongbl = Trim((dR.Item("bh_jongbl") & ""))
            .Upchemyung = Trim((dR.Item("bh_upchemyung") & ""))
            .Sungkiho = Trim((dR.Item("bh_sungkiho") & ""))
            .Sagoymd = Trim((dR.Item("bh_sagoymd") & ""))
            .Okymd = Trim((dR.Item("bh_okymd") & ""))
            .USERNAME = Trim((dR.Item("bh_username") & ""))
            .acceptNO = Trim((dR.Item("bh_acceptno") & ""))
            .vouchNO = Trim((dR.Item("bh_vouchno") & ""))
            .Etc1 = Trim((dR.Item("bh_etc1") & ""))
            .Etc2 = Trim((dR.Item("bh_etc2") & ""))
            .Etc3 = Trim((dR.Item("bh_etc3") & ""))
            .Etc4 = Trim((dR.Item("bh_etc4") & ""))
            .Etc5 = Trim((dR.Item("bh_etc5") & ""))
            .encType = Trim((dR.Item("bh_enctype") & ""))

        End With

        bhReadFromRs = tmpRec
    End Function

    Public Sub cashDataSlice(ByVal Etc10 As String, ByRef checkNO As String, ByRef cashYongGubun As String, ByRef spinYn As String)
        Dim mySplit As String()

        'Etc10(bh_chulgubun) ex. checkNO|cashYongGubun|spinYn  (Ⱥν؍)
        If InStr(1, Etc10, "|") = 0 Then Etc10 = Etc10 + "|"

        ' Because a "|" is appended when none is present, there are always at least two parts and
        ' mySplit(1) exists; for example, "A12" becomes "A12|", giving ("A12", "").
        mySplit = Split(Etc10, "|")

        checkNO = mySplit(0)
        cashYongGubun = mySplit(1)
        ' A blank second part becomes the string "0" under Option Strict Off.
        If Trim(cashYongGubun) = "" Then cashYongGubun = 0

        ' A third part exists only when Etc10 has two or more pipes; otherwise spinYn keeps the
        ' caller's value.
        If UBound(mySplit) > 1 Then spinYn = mySplit(2)

        ' A blank or Nothing spinYn defaults to "1".
        If Trim(spinYn) = "" Then spinYn = 1

    End Sub

End Class
