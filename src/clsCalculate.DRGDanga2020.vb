' Prices one inpatient case from a score record: it works out a total amount (Chong), the
' patient's share (Bon) and the remaining claim (Chung), and writes an exception total and
' exception patient share back into the record. It first picks an exception amount by code prefix
' and index. It then blends two scores 20/80 and multiplies by the unit price. Next it picks a
' patient rate from the record's flags, special code and date. Every date test compares Ymd as a
' string, so callers must pass an eight-digit yyyyMMdd value.
Option Strict Off
Option Explicit On

Imports pelnodexModCommon.modCommon

Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate

    ''' <summary>
    ''' All outputs come back through ByRef arguments. drgBaseIbwonKumak is only an input: the same
    ''' patient rate chosen for Bon scales it into drgBaseIbwonBonKumak.
    ''' </summary>
    Public Sub DRGDanga2020(ByRef dbR As drgBaseRecord, ByRef kbysR As kibonRecord, ByRef Chong As Double, ByRef Bon As Double, ByRef Chung As Double, ByRef Ymd As String, Optional ByVal ynTrue As Boolean = False, Optional ByVal drgBaseIbwonKumak As Double = 0, Optional ByRef drgBaseIbwonBonKumak As Double = 0)
        '±ÇÇ¢ 2020¹Ý¿µ
        '±ÇÇ¢ 20210315 ³â 1.5% »óÇâ
        '±ÇÇ¢ 202207 1.2% »óÇâ
        '±ÇÇ¢ 202307 0.8% »óÇâ
        '**Ç¥ 54¹øÂ°(Ãâ»ý)ÇÏÇâºÐ¾ß
        'Á¶°Ç1(±¸)*0.2+Á¶°Ç1((¿ù4ÀÎÁ¡°è)*0.8

        '¿ù.±ÝÇ×¸ñº° ÃÑ±ÝÇ×¸ñ°¢°¢ Æ÷ÇÔ Å×Æ®¸¦ ÇÑ´Ù<°è»ê¹æ¹ý> º¸  7¹ø
        '** À×ÆÒÀÌ½½È¸¹ý (´Ü°áÁõ¿Ü) **********************************************
        '**********************************************************************
        '¿ù±Þ¿© »ó´ë°¡Ä¡ Á¡¼ö(Á¶°ÇE)=(å°¡»ê ¿ù±Þ¿©-Æò±Õ)¡¿»ó´ë°¡Ä¡ Á¡¼ö(Á¶°ÇE)
        Dim jong1 As Double
        Dim jong2 As Double
        ' Only prefixes C051 to C054 replace exChongKumak. For any other code, or an index that is
        ' not matched, exChongKumak keeps the value it had on entry, and that value still feeds
        ' exBonKumak below.
        Select Case UCase(Left(dbR.drgCode, 4))
            Case "C051"
                'Á¶°ÇÀÌ ÀÖ´Â°æ¿ì
                If Trim(dbR.exeptionIndex) = "1" Then '1
                    dbR.exChongKumak = dbR.exKumak1
                End If
            Case "C052"
                If Trim(dbR.exeptionIndex) = "1" Then
                    dbR.exChongKumak = dbR.exKumak1
                ElseIf Trim(dbR.exeptionIndex) = "2" Then
                    dbR.exChongKumak = dbR.exKumak2
                End If
            Case "C053"
                '¾Æ±âºÐ¸¸
                If Trim(dbR.exeptionIndex) = "3" Then '1
                    dbR.exChongKumak = dbR.exKumak1
                End If
            Case "C054"
                '¾Æ±âºÐ¸¸
                If Trim(dbR.exeptionIndex) = "3" Then
                    dbR.exChongKumak = dbR.exKumak1
                ElseIf Trim(dbR.exeptionIndex) = "4" Then
                    dbR.exChongKumak = dbR.exKumak2
                End If
        End Select
        '2007³âÀÌÈÄÁ¤ÇÐûÁ¶°ÇA
        jong1 = dbR.b_Jumsu + RoundD((dbR.Ibsu - dbR.Avg) * dbR.Jumsu, 2) + dbR.addJumsu
        '2007³âÀÌÈÄÁ¤ÇÐûÁ¶°ÇF
        Select Case dbR.Ibsu
            ' jong1, just above, moves the base score linearly by the distance of Ibsu from Avg.
            ' jong2 moves only outside the Down to Up band, and values equal to Down or Up fall to
            ' Case Else. Example: b_Jumsu=100, Jumsu=2.5, addJumsu=0, Avg=6, Down=5, Up=8, Ibsu=10
            ' gives jong1=110 and jong2=100+(10-8)*2.5=105.
            Case Is < dbR.Down
                jong2 = dbR.b_Jumsu - RoundD((dbR.Down - dbR.Ibsu) * dbR.Jumsu, 2) + dbR.addJumsu
            Case Is > dbR.Up
                jong2 = dbR.b_Jumsu + RoundD((dbR.Ibsu - dbR.Up) * dbR.Jumsu, 2) + dbR.addJumsu
            Case Else
                jong2 = dbR.b_Jumsu + dbR.addJumsu
        End Select
        ' Each score is rounded after weighting and before the sum. With the example above and
        ' jumDanga=80: (22+84)*80=8480.
        Chong = (RoundD(jong1 * 0.2, 2) + RoundD(jong2 * 0.8, 2)) * dbR.jumDanga
        Chong = RoundD(Chong, 3)
        ' From this date Chong and exChongKumak both take the three-argument RoundD form.
        ' exChongKumak is rounded before the branches below multiply it, so its share uses the
        ' rounded figure.
        If Trim(Ymd) >= "20211001" Then
            Chong = RoundD(Chong, 1, 1)
            dbR.exChongKumak = RoundD(dbR.exChongKumak, 1, 1)
        End If
        '2000.06.30Á¤¿Ï´Ü°á
        If UCase(dbR.Gongsang) = "E" Or UCase(dbR.Gongsang) = "F" Then '³úÀç°¡°£É¸¹ý
            ' The branches are tested in order, and the first match wins: special code, then Sw37,
            ' then Sw6, then Sw3. F004 and F019 carry no patient share here, unlike F004 in the
            ' other Gongsang branch.
            If UCase(dbR.specialCode) = "F004" Or UCase(dbR.specialCode) = "F019" Then ' º»ÀÎ±³Åëº¸Çè ±¹°¡,¸Ó½á³± ¼º°øÇÁ·Î±×·¥ Ãâ»ý°æ¿ì
                Bon = 0
                dbR.exBonKumak = 0
                drgBaseIbwonBonKumak = 0
            ElseIf UCase(dbR.specialCode) = "F020" Then
                ' The share is taken from jong1 alone, not the blended total. With jong1=110 and
                ' jumDanga=80, Bon is 110*0.03*80=264.
                Bon = (jong1 * 0.03) * dbR.jumDanga
                dbR.exBonKumak = dbR.exChongKumak * 0.03
                drgBaseIbwonBonKumak = drgBaseIbwonKumak * 0.03
            ElseIf UCase(dbR.Sw37) = "Y" Then
                ' Sw37 "Y" drops to a zero share on or after this date. Before it, the rate is
                ' KiYs(275), read as a percentage.
                If Trim(Ymd) >= "20250101" Then
                    Bon = 0
                    dbR.exBonKumak = 0
                    drgBaseIbwonBonKumak = 0
                Else
                    Bon = (jong1 * (kbysR.KiYs(275) / 100)) * dbR.jumDanga
                    dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(275) / 100)
                    drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(275) / 100)
                End If
            Else
                ' The date gate applies only to Sw6 "S". Sw6 "Y" takes KiYs(197) whatever the
                ' date.
                If Trim(Ymd) >= "20091201" And UCase(dbR.Sw6) = "S" Then
                    Bon = (jong1 * (kbysR.KiYs(110) / 100)) * dbR.jumDanga
                    dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(110) / 100)
                    drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(110) / 100)
                ElseIf UCase(dbR.Sw6) = "Y" Then
                    Bon = (jong1 * (kbysR.KiYs(197) / 100)) * dbR.jumDanga
                    dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(197) / 100)
                    drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(197) / 100)
                Else
                    If Trim(Ymd) >= "20090701" And UCase(dbR.Sw3) = "S" Then
                        Bon = (jong1 * (kbysR.KiYs(68) / 100)) * dbR.jumDanga
                        dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(68) / 100)
                        drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(68) / 100)
                    Else
                        Bon = (jong1 * (kbysR.KiYs(199) / 100)) * dbR.jumDanga
                        dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(199) / 100)
                        drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(199) / 100)
                    End If
                End If
            End If
        Else
            ' For any other Gongsang, any one of these four conditions is enough to zero all three
            ' shares.
            If UCase(dbR.specialCode) = "F005" Or UCase(dbR.specialCode) = "F027" Or UCase(dbR.Sw38) = "Y" _
                Or UCase(dbR.Sw37) = "S" Then
                Bon = 0
                dbR.exBonKumak = 0   '2005.06.30¿øÁø½ÇÇè¼¶
                drgBaseIbwonBonKumak = 0
            ElseIf UCase(dbR.specialCode) = "F018" Then


                ' F018 uses a fixed 5% rather than a KiYs entry.
                Bon = (jong1 * 0.05) * dbR.jumDanga
                dbR.exBonKumak = dbR.exChongKumak * 0.05
                drgBaseIbwonBonKumak = drgBaseIbwonKumak * 0.05
            ElseIf UCase(dbR.specialCode) = "F004" Then
                ' In this branch F004 takes a table rate from KiYs(220) instead of zero.
                Bon = (jong1 * (kbysR.KiYs(220) / 100)) * dbR.jumDanga
                dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(220) / 100)
                drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(220) / 100)
            ElseIf UCase(dbR.Sw37) = "Y" Then
                If Trim(Ymd) >= "20250101" Then
                    Bon = 0
                    dbR.exBonKumak = 0
                    drgBaseIbwonBonKumak = 0
                Else
                    Bon = (jong1 * (kbysR.KiYs(275) / 100)) * dbR.jumDanga
                    dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(275) / 100)
                    drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(275) / 100)
                End If
            Else
                If Trim(Ymd) >= "20091201" And UCase(dbR.Sw6) = "S" Then
                    Bon = (jong1 * (kbysR.KiYs(110) / 100)) * dbR.jumDanga

                    dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(110) / 100)
                    drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(110) / 100)
                ElseIf UCase(dbR.Sw6) = "Y" Then
                    Bon = (jong1 * (kbysR.KiYs(197) / 100)) * dbR.jumDanga
                    dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(197) / 100)
                    drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(197) / 100)
                Else
                    If Trim(Ymd) >= "20090701" And UCase(dbR.Sw3) = "S" Then
                        Bon = (jong1 * (kbysR.KiYs(68) / 100)) * dbR.jumDanga '2009-07-01 ÀÇ·á±Þ¿© Àü¸éµî±Þ
                        dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(68) / 100)
                        drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(68) / 100)
                    Else
                        ' When no flag matches, the rate falls back to the code prefix: O010 and
                        ' O015 use a fixed 17%, and every other code uses KiYs(8).
                        Select Case UCase(Left(dbR.drgCode, 4))
                            Case "O010", "O015"
                                '°Ç°Ç
                                Bon = (jong1 * 0.17) * dbR.jumDanga
                                dbR.exBonKumak = dbR.exChongKumak * 0.17
                                drgBaseIbwonBonKumak = drgBaseIbwonKumak * 0.17
                            Case Else
                                Bon = (jong1 * (kbysR.KiYs(8) / 100)) * dbR.jumDanga '³ó¾î°¡±¸ ÁöÁ¤ - ÀÌÀü
                                dbR.exBonKumak = dbR.exChongKumak * (kbysR.KiYs(8) / 100)
                                drgBaseIbwonBonKumak = drgBaseIbwonKumak * (kbysR.KiYs(8) / 100)
                        End Select
                    End If
                End If
            End If
        End If

        ' Only Bon is rounded here. exBonKumak and drgBaseIbwonBonKumak leave the method unrounded
        ' on every path.
        If Trim(Ymd) >= "20211001" Then
            Bon = RoundD(Bon, 1, 1)
        End If

        ' Chung is derived from the already rounded Chong and Bon, so the three outputs stay
        ' consistent. Before the cut-over date Bon and Chung are rounded to 4 places, while Chong
        ' keeps the 3-place rounding applied earlier.
        If Trim(Ymd) >= "20211001" Then
            Chung = RoundD(Chong - Bon, 1, 1)
        Else
            Bon = RoundD(Bon, 4)
            Chung = RoundD(Chong - Bon, 4)
        End If
    End Sub

End Class
