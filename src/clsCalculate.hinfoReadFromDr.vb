' Builds a dated record of per-category settings for one site from the "foodstaff" table of an
' in-memory DataSet. hospitalInfoReadDS keeps the rows for the site that are dated on or before
' the requested day. It sorts them by category with the newest first, then hands the first row of
' each category to hinfoReadFromDr. hinfoReadFromDr copies that row's columns into the fields of
' the category letter. The same record is passed through every call and returned, so a category
' with no row keeps the values set by Initialize.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.clsCommonApp
Imports pelnodexModels.Models
Imports pelnodexRefInterface.iBaseRefFactory
Imports System.Windows.Forms
Imports pelnodexModCommon.clsCalcModule

Partial Public Class clsCalculate

    ''' <summary>
    ''' The category letter is upper-cased, so "a" and "A" match alike. A letter outside A to Q
    ''' leaves the record unchanged. Appending "" to each column turns DBNull into an empty string
    ''' before Trim.
    ''' </summary>
    Private Function hinfoReadFromDr(dR As DataRow, hinfoR As ixdeRelStructure.clsCalculateStructure.hospitalInfoDateRecord, fsGubun As String) As ixdeRelStructure.clsCalculateStructure.hospitalInfoDateRecord

        Dim Saup = Trim(dR("fs_saup") & "")
        Dim Ymd = Trim(dR("fs_ymd") & "")

        Select Case UCase(fsGubun)
            Case "A"
                hinfoR.dietitianDate = Trim(dR("fs_ymd") & "")
                hinfoR.dietitianCount = dR("fs_inwon")
                hinfoR.dietitianGrade = Trim(dR("fs_grade") & "")
                hinfoR.dietitianCheck = Trim(dR("fs_yes") & "")
                ' Val reads leading digits and gives 0 for empty or non-numeric text. For example,
                ' "3x" becomes 3.
                hinfoR.dietitianEtcCount = Val(Trim(dR("fs_etc1") & ""))
            Case "B"
                hinfoR.cookerDate = Trim(dR("fs_ymd") & "")
                hinfoR.cookerCount = dR("fs_inwon")
                hinfoR.cookerGrade = Trim(dR("fs_grade") & "")
                hinfoR.cookerEtcCount = Val(Trim(dR("fs_etc1") & ""))
            Case "C"
                hinfoR.selectDate = Trim(dR("fs_ymd") & "")
                hinfoR.selectCheck = Trim(dR("fs_yes") & "")
            Case "D"
                hinfoR.directDate = Trim(dR("fs_ymd") & "")
                hinfoR.directCheck = Trim(dR("fs_yes") & "")
            Case "E"
                hinfoR.nurseDate = Trim(dR("fs_ymd") & "")
                hinfoR.nurseGrade = Trim(dR("fs_grade") & "")
                hinfoR.nurseCheck1 = Trim(dR("fs_yes") & "")
                hinfoR.nurseCheck2 = Trim(dR("fs_etc1") & "")
                hinfoR.nurseNightOnly = Trim(dR("fs_etc2") & "")
                hinfoR.nurseNight = Trim(dR("fs_etc3") & "")
                hinfoR.nurseGrades = Trim(dR("fs_value1") & "")

                ' Eight-digit yyyyMMdd strings compare in date order. Ymd and nurseDate both hold
                ' this row's fs_ymd, so a row dated 20240315 reaches the Else branch and
                ' nurseGrade takes the fs_value1 text.
                If Trim(Ymd) >= "20240101" Then
                    If Trim(hinfoR.nurseDate) < "20240101" Then
                        hinfoR.nurseGrades = hinfoR.nurseGrade
                    Else
                        hinfoR.nurseGrade = hinfoR.nurseGrades
                    End If
                End If
                hinfoR.nurseLockWardEx = Trim(dR("fs_etc4") & "")


            Case "F"
                hinfoR.readingDate = Trim(dR("fs_ymd") & "")
                hinfoR.readingCheck = Trim(dR("fs_yes") & "")
                hinfoR.readingMRIType = Trim(dR("fs_etc1") & "")
                hinfoR.readingMRITest = Trim(dR("fs_etc2") & "")
            Case "G"
                hinfoR.doctorDate = Trim(dR("fs_ymd") & "")
                hinfoR.doctorGrade = Trim(dR("fs_grade") & "")
                hinfoR.doctorCheck = Trim(dR("fs_yes") & "")
            Case "H"
                hinfoR.icuDate = Trim(dR("fs_ymd") & "")
                hinfoR.icuGrade = Trim(dR("fs_grade") & "")
                hinfoR.icuCheck = Trim(dR("fs_yes") & "")
                hinfoR.icuGrades = Trim(dR("fs_value1") & "")
                hinfoR.icuDoctors = Trim(dR("fs_etc1") & "")

                '2024.02.06 요청
                If Trim(Ymd) >= "20240101" Then
                    ' The same date rule as category E. For a row dated 20240101 or later,
                    ' icuGrade takes the fs_value1 text.
                    If Trim(hinfoR.icuDate) < "20240101" Then
                        hinfoR.icuGrades = hinfoR.icuGrade
                    Else
                        hinfoR.icuGrade = hinfoR.icuGrades
                    End If
                End If

            Case "I"
                hinfoR.npDate = Trim(dR("fs_ymd") & "")
                hinfoR.npGrade = Trim(dR("fs_grade") & "")
            Case "J"
                hinfoR.regionDate = Trim(dR("fs_ymd") & "")
                hinfoR.regionCheck1 = Trim(dR("fs_grade") & "")
                hinfoR.regionCheck2 = Trim(dR("fs_yes") & "")
            Case "K"
                hinfoR.pharmacistDate = Trim(dR("fs_ymd") & "")
                hinfoR.pharmacistCheck1 = Trim(dR("fs_yes") & "")
                hinfoR.pharmacistCheck2 = Trim(dR("fs_etc1") & "")
                hinfoR.pharmacistCheck3 = Trim(dR("fs_etc2") & "")
                hinfoR.pharmacistCheck4 = Trim(dR("fs_etc3") & "")
            Case "L"
                hinfoR.wdrgDate = Trim(dR("fs_ymd") & "")
                hinfoR.wdrgGrade = Trim(dR("fs_grade") & "")
                hinfoR.wdrgCheck1 = Trim(dR("fs_yes") & "")
                hinfoR.wdrgCheck2 = Trim(dR("fs_etc1") & "")
            Case "M"
                hinfoR.qualityDate = Trim(dR("fs_ymd") & "")
                hinfoR.qualityCheck1 = Trim(dR("fs_grade") & "")
                hinfoR.qualityCheck2 = Trim(dR("fs_yes") & "")
                hinfoR.qualityCheck3 = Trim(dR("fs_etc1") & "")
            Case "N"
                hinfoR.hinfoDate = Trim(dR("fs_ymd") & "")
                hinfoR.hinfoCheck = Trim(dR("fs_grade") & "")
                hinfoR.hinfoSpecialGrade = Trim(dR("fs_yes") & "")
                hinfoR.hinfoSpecialCategory = Trim(dR("fs_etc1") & "")
                hinfoR.hinfoInfect = Trim(dR("fs_etc2") & "")
                hinfoR.hinfoSecu = Trim(dR("fs_etc3") & "")

                ' hinfoSecu keeps its value only when the date is 20200701 or later, the check is
                ' "1" and Val gives 1 to 2. For example, a row dated 20200615 with "1", or any row
                ' with "3", ends up with "0".
                If Trim(hinfoR.hinfoDate) < "20200701" Or
                   Trim(hinfoR.hinfoCheck) <> "1" Or
                   Val(hinfoR.hinfoSecu) < 1 Or
                   Val(hinfoR.hinfoSecu) > 2 Then
                    hinfoR.hinfoSecu = "0"
                End If


                hinfoR.hinfoTwinBed = Trim(dR("fs_etc4") & "")
                hinfoR.hinfoResClinic = Trim(dR("fs_etc5") & "")
                hinfoR.hinfoInfectGrade = dR("fs_inwon")
                hinfoR.hinfoInfectGasan = Trim(dR("fs_value1") & "")
                hinfoR.hinfoLDRGQuality = Trim(dR("fs_value2") & "")
                hinfoR.hinfoLockWardManage = Trim(dR("fs_value3") & "")

                ' Anything other than "1", including an empty column, is stored as "0".
                If Trim(hinfoR.hinfoLockWardManage) <> "1" Then
                    hinfoR.hinfoLockWardManage = "0"
                End If

            Case "O"
                hinfoR.icuBabyDate = Trim(dR("fs_ymd") & "")
                hinfoR.icuBabyGrade = Trim(dR("fs_value1") & "")
                hinfoR.icuBabyCheck = Trim(dR("fs_yes") & "")
                hinfoR.icuBabyDoctors = Trim(dR("fs_etc1") & "")
            Case "P"
                hinfoR.icuChildDate = Trim(dR("fs_ymd") & "")
                hinfoR.icuChildGrade = Trim(dR("fs_value1") & "")
                hinfoR.icuChildCheck = Trim(dR("fs_yes") & "")
                hinfoR.icuChildDoctors = Trim(dR("fs_etc1") & "")
            Case "Q"
                hinfoR.hiIINightTreat = Trim(dR("fs_yes") & "")
                ' Strings are compared, not numbers. An empty column (below "1") or "6" (above
                ' "5") is stored as "0".
                If Trim(hinfoR.hiIINightTreat) < "1" Or Trim(hinfoR.hiIINightTreat) > "5" Then
                    hinfoR.hiIINightTreat = "0"
                End If
                hinfoR.hiIIWeekDays = Trim(dR("fs_value1") & "")
                hinfoR.hiII개문시간 = Trim(dR("fs_etc1") & "")

        End Select

        Return hinfoR
    End Function

    ''' <summary>
    ''' Returns the initialized record when no rows match. On an exception, it logs the error and
    ''' returns whatever fields were filled before the failure.
    ''' </summary>
    Function hospitalInfoReadDS(baseDS As DataSet, Saup As String, Ymd As String) As hospitalInfoDateRecord
        Dim hinfoR As New hospitalInfoDateRecord

        Dim DT As DataTable
        Dim whereClause As String
        Dim bfGubun As String = ""
        Dim Gubun As String

        hinfoR.Initialize()

        Try
            ' Single quotes are doubled, so the site and date values stay inside their string
            ' literals in the DataTable filter expression.
            whereClause = " fs_saup = '" & Replace(Saup & "", "'", "''") & "' "
            whereClause = whereClause & " AND fs_ymd <= '" & Replace(Ymd & "", "'", "''") & "' "

            ' With this sort order, the first row of each category is its most recent row dated on
            ' or before Ymd.
            Dim foundRows() As DataRow = baseDS.Tables("foodstaff").Select(whereClause, " fs_gubun ASC, fs_ymd DESC ")

            ' With no matching rows, the record from Initialize is returned as is.
            If foundRows.Count() = 0 Then
                foundRows = Nothing

                hospitalInfoReadDS = hinfoR
                Exit Function
            End If


            DT = foundRows.CopyToDataTable()

            For Each dRow As DataRow In DT.Rows
                Gubun = Trim(dRow("fs_gubun") & "")

                ' Rows of one category are adjacent because of the sort, so only the first one is
                ' applied. For example, with C rows dated 20230101 and 20220101, only the 20230101
                ' row sets the C fields.
                If Trim(Gubun) <> Trim(bfGubun) Then
                    bfGubun = Trim(Gubun)
                    hinfoR = hinfoReadFromDr(dRow, hinfoR, Gubun)
                End If
            Next

            DT.Dispose()
            DT = Nothing

            ' This flag is set only after the loop finishes, so the Catch path returns the record
            ' without it.
            hinfoR.is요양정신병원 = pelnodexModCommon.clsCalcModule.get요양정신병원(Saup)
            hospitalInfoReadDS = hinfoR
        Catch ex As Exception
            ' The error is logged rather than rethrown, so callers always receive a record.
            Call pelnodexModCommon.modCommon.ErrLog2(ex.Message, True)
            hospitalInfoReadDS = hinfoR
        End Try

    End Function

    ''' <summary>
    ''' kbysR is passed ByRef, so the caller sees the change. When get요양정신병원 returns True, element
    ''' 282 of KiYs is copied into element 114 and the result is True. Otherwise kbysR is left
    ''' untouched and the result is False.
    ''' </summary>
    Function getHosClass(Saup As String, ByRef kbysR As kibonRecord) As Boolean
        If pelnodexModCommon.clsCalcModule.get요양정신병원(Saup) = True Then
            kbysR.KiYs(114) = kbysR.KiYs(282)
            getHosClass = True
        Else
            getHosClass = False
        End If
    End Function

    ''' <summary>
    ''' Forwards to the three-argument overload with Nothing as the third argument.
    ''' </summary>
    Public Function hospitalInfoRead(Saup As String, Ymd As String) As hospitalInfoDateRecord
        Return hospitalInfoRead(Saup, Ymd, Nothing)
    End Function


End Class
