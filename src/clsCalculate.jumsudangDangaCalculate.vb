Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports pelnodexModCommon.modCommon
Imports pelnodexModels
Imports pelnodexVarSetup.VarSetup

Partial Public Class clsCalculate

    ''' <summary>
    ''' Reprices the record in place: Danga is overwritten and also returned, while drgDanga is only
    ''' written when isCheck is true, so without isCheck it keeps whatever value it already had.
    ''' </summary>
    Public Function jumsudangDangaCalculate(ByRef jyR As ixdeRelStructure.clsCalculateStructure.jyRecord, ByVal Ymd As String, _
                                            ByVal base114 As Double, ByVal base251 As Double, _
                                            Optional ByVal Sw1 As String = "", Optional ByVal isCheck As Boolean = False) As Double

        ' Yakgu "1" or "2" after trimming takes the point-based branches; any other value,
        ' including empty, falls to the plain branch at the end.
        If (Trim(jyR.Yakgu) = "1") Or (Trim(jyR.Yakgu) = "2") Then
            If Trim(jyR.NotJumsu) = "1" Then
                '수가자료에 무점수로 등록된 약제 
                If (Trim(jyR.Gasan) = "1") Then
                    ' Gasan "1" selects 0 as the second RoundD argument and every other Gasan
                    ' value selects 1; drgDanga below uses the same choice.
                    jyR.Danga = RoundD(jyR.Danga, 0, True, "")
                Else
                    jyR.Danga = RoundD(jyR.Danga, 1, True, "")
                End If
                If isCheck Then
                    ' Sw1 is matched case-insensitively, so "y" also enables drgDanga; a tKumak1
                    ' of zero or less leaves drgDanga untouched.
                    If Microsoft.VisualBasic.UCase(Sw1) = "Y" Then
                        If jyR.tKumak1 > 0 Then
                            jyR.drgDanga = If(Trim(jyR.Gasan) <> "1", RoundD(jyR.tKumak1, 1, True, ""), RoundD(jyR.tKumak1, 0, True, ""))
                        End If
                    End If
                End If
            ElseIf (Trim(jyR.hCode) = "08" AndAlso Trim(jyR.mCode) = "32") Then
                '온열치료 (조기발효)
                jyR.Danga = jumsuDangGaesan(Ymd, jyR.Danga, base251, jyR.Gasan)
                If isCheck Then
                    If Microsoft.VisualBasic.UCase(Sw1) = "Y" Then
                        If jyR.tKumak1 > 0 Then
                            jyR.drgDanga = jumsuDangGaesan(Ymd, jyR.tKumak1, base251, jyR.Gasan)
                        End If
                    End If
                End If
            ElseIf (Trim(Ymd) >= "20080101") And (Trim(jyR.dpGubun) = "01" Or (Trim(jyR.dpGubun) >= "04" And Trim(jyR.dpGubun) <= "06")) And (Trim(jyR.puCert) <> "1") Then
                ' The base comes from baseJumsuSeek, keyed by SutakKiho, dpGubun and dpCode, with
                ' base114 passed along, instead of from base114 directly.
                jyR.Danga = jumsuDangGaesan(Ymd, jyR.Danga, baseJumsuSeek(jyR.SutakKiho, Ymd, base114, jyR.dpGubun, jyR.dpCode), jyR.Gasan)
                If isCheck Then
                    If Microsoft.VisualBasic.UCase(Sw1) = "Y" Then
                        If jyR.tKumak1 > 0 Then
                            jyR.drgDanga = jumsuDangGaesan(Ymd, jyR.tKumak1, baseJumsuSeek(jyR.SutakKiho, Ymd, base114, jyR.dpGubun, jyR.dpCode), jyR.Gasan)
                        End If
                    End If
                End If
            Else
                ' A zero jumDanga is replaced by base114 and stored back on the record, so later
                ' use of the same record sees the filled value.
                If jyR.jumDanga = 0 Then jyR.jumDanga = base114
                If isCheck Then
                    ' With isCheck, Danga is priced from its own value at jumDanga, while drgDanga
                    ' is priced from tKumak1 at base114; both results are kept.
                    jyR.Danga = jumsuDangGaesan(Ymd, jyR.Danga, jyR.jumDanga, jyR.Gasan)
                    If (Microsoft.VisualBasic.UCase(Sw1) = "Y") And (jyR.tKumak1 > 0) Then
                        jyR.drgDanga = jumsuDangGaesan(Ymd, jyR.tKumak1, base114, jyR.Gasan)
                    End If
                Else
                    ' Without isCheck, Sw1 "Y" with a positive tKumak1 replaces Danga with the
                    ' tKumak1 price at base114, ignoring the existing Danga and jumDanga.
                    If (Microsoft.VisualBasic.UCase(Sw1) = "Y") And (jyR.tKumak1 > 0) Then
                        jyR.Danga = jumsuDangGaesan(Ymd, jyR.tKumak1, base114, jyR.Gasan)
                    Else
                        jyR.Danga = jumsuDangGaesan(Ymd, jyR.Danga, jyR.jumDanga, jyR.Gasan)
                    End If

                End If
            End If
        Else
            ' Codes outside Yakgu 1/2 skip jumsuDangGaesan and only go through RoundD with False
            ' as its third argument.
            jyR.Danga = RoundD(jyR.Danga, 0, False, "")
            If isCheck Then
                If jyR.tKumak1 > 0 Then
                    ' Here drgDanga copies tKumak1 unchanged, and Sw1 is not consulted.
                    jyR.drgDanga = jyR.tKumak1
                End If
            End If
        End If

        jumsudangDangaCalculate = jyR.Danga

    End Function

    ''' <summary>
    ''' Follows the same branch order as jumsudangDangaCalculate but on loose values. Only jumDanga
    ''' is written back, because it is ByRef. There is no puCert test. The Sw1/drgDanga override
    ''' replaces the result, as in the non-isCheck path.
    ''' </summary>
    Public Function dangaCalculate(ByVal sDanga As Double, ByVal Ymd As String, _
                                   ByVal Yakgu As String, ByVal notJumsu As String, ByVal hCode As String, ByVal mCode As String, ByVal Gasan As String, ByVal base114 As Double, ByVal base251 As Double, _
                                   ByVal dpGubun As String, ByVal dpCode As String, ByVal dpYoyangkiho As String, ByRef jumDanga As Double, _
                                   Optional ByVal Sw1 As String = "", Optional ByVal drgDanga As Double = 0) As Double

        Dim newDanga As Double = sDanga

        If Trim(Yakgu) = "1" Or Trim(Yakgu) = "2" Then
            If Trim(notJumsu) = "1" Then
                If Trim(Gasan) = "1" Then
                    newDanga = RoundD(sDanga, 0, True, "")
                Else
                    newDanga = RoundD(sDanga, 1, True, "")
                End If
            ElseIf Trim(hCode) = "08" And Trim(mCode) = "32" Then
                newDanga = jumsuDangGaesan(Ymd, sDanga, base251, Gasan)
            ElseIf (Trim(Ymd) >= "20080101") And (Trim(dpGubun) = "01" Or (Trim(dpGubun) >= "04" And Trim(dpGubun) <= "06")) Then
                newDanga = jumsuDangGaesan(Ymd, sDanga, baseJumsuSeek(dpYoyangkiho, Ymd, base114, dpGubun, dpCode), Gasan)
            Else
                ' Because jumDanga is ByRef, the base114 default reaches the caller's variable.
                If jumDanga = 0 Then jumDanga = base114
                If (Microsoft.VisualBasic.UCase(Sw1) = "Y") And (drgDanga > 0) Then
                    newDanga = jumsuDangGaesan(Ymd, drgDanga, base114, Gasan)
                Else
                    newDanga = jumsuDangGaesan(Ymd, sDanga, jumDanga, Gasan)
                End If

            End If
        Else
            newDanga = RoundD(sDanga, 0, False, "")
        End If

        dangaCalculate = newDanga

    End Function

End Class
