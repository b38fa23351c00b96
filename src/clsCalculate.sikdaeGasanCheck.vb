' Runs the meal-cost checks on one date record and item record, choosing which checks apply from
' the record's date, the item's mCode and the record's Yuhyung. Only sikdaeCheckChiryo's result is
' used, handed back through the ByRef onChiryo flag, and the function itself always returns True.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.ModCommon
Imports pelnodexVarSetup.clsVarSetup
Imports pelnodexRefInterface.clsRefInterface
Imports pelnodexModels.clsModels

Partial Public Class clsCalculate

    Function sikdaeGasanCheck(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, ByRef Chungymd As String, Optional ByRef onChiryo As Boolean = False, Optional ByVal tHanbang As Boolean = False, Optional ByVal onAuto As Boolean = False, Optional ByVal yCheck As String = "0", Optional ByVal otherIndex As String = "") As Boolean

        '//식대
        Select Case True
            ' Dates are compared as trimmed yyyymmdd strings, so ordering holds only for 8-digit
            ' values, e.g. "20220815" >= "20220701".
            Case Trim(adR.jrR.Ymd) >= "20220701" And Len(ojyR.yCode) = 5 '240225    - 질병보건소 추가
                Select Case Trim(ojyR.mCode)
                    Case "90", "91", "92", "93"
                        foodCheck(adR, ojyR, tHanbang)
                End Select
        End Select
        '//위치 조정 20170317 질병대상 특수시설급여, 선택의료, 국외
        If Trim(adR.jrR.Yuhyung) <> "05" Then
            Select Case True
                Case Trim(adR.jrR.Ymd) >= "20151001"
                    Select Case Trim(ojyR.mCode)
                        Case "91" '//의과
                            sikdaeCheckYongyang(adR, ojyR, tHanbang, otherIndex)
                            sikdaeCheckJori(adR, ojyR, tHanbang, otherIndex)
                            sikdaeCheckJikyong(adR, ojyR, tHanbang, otherIndex)
                        Case "92" '//치과 + 요양병원 요양시설
                            sikdaeCheckJikyong(adR, ojyR, tHanbang, otherIndex)
                            ' Once onChiryo is True the check is skipped on later calls sharing
                            ' that flag; in auto mode it runs only when yCheck is "1".
                            If Not (onChiryo = True OrElse (onAuto = True And Trim(yCheck) <> "1")) Then
                                If sikdaeCheckChiryo(adR, ojyR, tHanbang, otherIndex) = True Then
                                    onChiryo = True
                                End If
                            End If
                        Case "93"
                            sikdaeCheckJikyong(adR, ojyR, tHanbang, otherIndex)
                    End Select

                Case Else
                    ' Chungymd is used only on this path, for dates before 20151001.
                    sikdaeCheck(adR, ojyR, Chungymd)
            End Select
        End If

        Return True

    End Function

End Class
