Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon
Imports pelnodexModels

Partial Public Class clsCalculate

    ''' <summary>
    ''' Copies one detailitemlist row into a record. Every category follows one column pattern:
    ''' dil_gX to bonKumak, dil_gXchung to chungKumak, dil_gXall to allKumak, dil_bX to bigupKumak
    ''' and dil_s_X to selectKumak. With Option Strict Off each value is converted when it is
    ''' assigned. So every column read here must exist in the row and must not be null. A DBNull in
    ''' a numeric column raises InvalidCastException, and a missing column raises ArgumentException.
    ''' </summary>
    Public Function detailItemListReadFromDr(dR As DataRow) As detailItemListRecord
        Dim G As detailItemListRecord
        G = New detailItemListRecord
        G.Initialize()
        G.dlAuto = dR("dil_dlauto")

        G.jinR.bonKumak = dR("dil_gjin")        'dilja 급여대상금액
        G.jinR.chungKumak = dR("dil_gjinchung")
        G.jinR.allKumak = dR("dil_gjinall")
        G.jinR.bigupKumak = dR("dil_bjin") 'dibc 급여대상금액 중 비급여
        G.jinR.selectKumak = dR("dil_s_jin") 'disc 급여대상금액 중 선택진료
        G.ib1R.bonKumak = dR("dil_gib1") 'dilja 급여대상금액
        G.ib1R.chungKumak = dR("dil_gib1chung")
        G.ib1R.allKumak = dR("dil_gib1all")
        G.ib1R.bigupKumak = dR("dil_bib1") 'dibc 급여대상금액 중 비급여
        G.ib1R.selectKumak = dR("dil_s_ib1") 'disc 급여대상금액 중 선택진료
        G.ib2R.bonKumak = dR("dil_gib2")        'dilja 급여대상금액
        G.ib2R.chungKumak = dR("dil_gib2chung")
        G.ib2R.allKumak = dR("dil_gib2all")
        G.ib2R.bigupKumak = dR("dil_bib2") 'dibc 급여대상금액 중 비급여
        G.ib2R.selectKumak = dR("dil_s_ib2") 'disc 급여대상금액 중 선택진료
        G.ibR.bonKumak = dR("dil_gib")        'dilja 급여대상금액
        G.ibR.chungKumak = dR("dil_gibchung")
        G.ibR.allKumak = dR("dil_giball")
        G.ibR.bigupKumak = dR("dil_bib") 'dibc 급여대상금액 중 비급여
        G.ibR.selectKumak = dR("dil_s_ib") 'disc 급여대상금액 중 선택진료
        G.dietR.bonKumak = dR("dil_gdiet")        'dilja 급여대상금액
        G.dietR.chungKumak = dR("dil_gdietchung")
        G.dietR.allKumak = dR("dil_gdietall")
        G.dietR.bigupKumak = dR("dil_bdiet") 'dibc 급여대상금액 중 비급여
        G.dietR.selectKumak = dR("dil_s_diet") 'disc 급여대상금액 중 선택진료

        G.toyak2R.bonKumak = dR("dil_gtoyak2") 'dilja 급여대상금액
        G.toyak2R.chungKumak = dR("dil_gtoyak2chung")
        G.toyak2R.allKumak = dR("dil_gtoyak2all")
        G.toyak2R.bigupKumak = dR("dil_btoyak2") 'dibc 급여대상금액 중 비급여
        G.toyak2R.selectKumak = dR("dil_s_toyak2") 'disc 급여대상금액 중 선택진료

        G.toyak1R.bonKumak = dR("dil_gtoyak1") 'dilja 급여대상금액
        G.toyak1R.chungKumak = dR("dil_gtoyak1chung")
        G.toyak1R.allKumak = dR("dil_gtoyak1all")
        G.toyak1R.bigupKumak = dR("dil_btoyak1") 'dibc 급여대상금액 중 비급여
        G.toyak1R.selectKumak = dR("dil_s_toyak1") 'disc 급여대상금액 중 선택진료

        G.jusa2R.bonKumak = dR("dil_gjusa2") 'dilja 급여대상금액
        G.jusa2R.chungKumak = dR("dil_gjusa2chung") 'dilja 급여대상금액
        G.jusa2R.allKumak = dR("dil_gjusa2all") 'dilja 급여대상금액
        G.jusa2R.bigupKumak = dR("dil_bjusa2") 'dibc 급여대상금액 중 비급여
        G.jusa2R.selectKumak = dR("dil_s_jusa2") 'disc 급여대상금액 중 선택진료

        G.jusa1R.bonKumak = dR("dil_gjusa1") 'dilja 급여대상금액
        G.jusa1R.chungKumak = dR("dil_gjusa1chung") 'dilja 급여대상금액
        G.jusa1R.allKumak = dR("dil_gjusa1all") 'dilja 급여대상금액
        G.jusa1R.bigupKumak = dR("dil_bjusa1") 'dibc 급여대상금액 중 비급여
        G.jusa1R.selectKumak = dR("dil_s_jusa1") 'disc 급여대상금액 중 선택진료

        G.machiR.bonKumak = dR("dil_gmachi") 'dilja 급여대상금액
        G.machiR.chungKumak = dR("dil_gmachichung") 'dilja 급여대상금액
        G.machiR.allKumak = dR("dil_gmachiall") 'dilja 급여대상금액
        G.machiR.bigupKumak = dR("dil_bmachi") 'dibc 급여대상금액 중 비급여
        G.machiR.selectKumak = dR("dil_s_machi") 'disc 급여대상금액 중 선택진료

        G.susulR.bonKumak = dR("dil_gsusul") 'dilja 급여대상금액
        G.susulR.chungKumak = dR("dil_gsusulchung") 'dilja 급여대상금액
        G.susulR.allKumak = dR("dil_gsusulall") 'dilja 급여대상금액
        G.susulR.bigupKumak = dR("dil_bsusul") 'dibc 급여대상금액 중 비급여
        G.susulR.selectKumak = dR("dil_s_susul") 'disc 급여대상금액 중 선택진료

        G.labR.bonKumak = dR("dil_glab") 'dilja 급여대상금액
        G.labR.chungKumak = dR("dil_glabchung") 'dilja 급여대상금액
        G.labR.allKumak = dR("dil_glaball") 'dilja 급여대상금액
        G.labR.bigupKumak = dR("dil_blab") 'dibc 급여대상금액 중 비급여
        G.labR.selectKumak = dR("dil_s_lab") 'disc 급여대상금액 중 선택진료

        G.xrayR.bonKumak = dR("dil_gxray") 'dilja 급여대상금액
        G.xrayR.chungKumak = dR("dil_gxraychung") 'dilja 급여대상금액
        G.xrayR.allKumak = dR("dil_gxrayall") 'dilja 급여대상금액
        G.xrayR.bigupKumak = dR("dil_bxray") 'dibc 급여대상금액 중 비급여
        G.xrayR.selectKumak = dR("dil_s_xray") 'disc 급여대상금액 중 선택진료

        G.xraychiryoR.bonKumak = dR("dil_gxraychiryo") 'dilja 급여대상금액
        G.xraychiryoR.chungKumak = dR("dil_gxraychiryochung") 'dilja 급여대상금액
        G.xraychiryoR.allKumak = dR("dil_gxraychiryoall") 'dilja 급여대상금액
        G.xraychiryoR.bigupKumak = dR("dil_bxraychiryo") 'dibc 급여대상금액 중 비급여
        G.xraychiryoR.selectKumak = dR("dil_s_xraychiryo") 'disc 급여대상금액 중 선택진료

        G.jaeryoR.bonKumak = dR("dil_gjaeryo") 'dilja 급여대상금액
        G.jaeryoR.chungKumak = dR("dil_gjaeryochung") 'dilja 급여대상금액
        G.jaeryoR.allKumak = dR("dil_gjaeryoall") 'dilja 급여대상금액
        G.jaeryoR.bigupKumak = dR("dil_bjaeryo") 'dibc 급여대상금액 중 비급여
        G.jaeryoR.selectKumak = dR("dil_s_jaeryo") 'disc 급여대상금액 중 선택진료

        G.ihakR.bonKumak = dR("dil_gihak") 'dilja 급여대상금액
        G.ihakR.chungKumak = dR("dil_gihakchung") 'dilja 급여대상금액
        G.ihakR.allKumak = dR("dil_gihakall") 'dilja 급여대상금액
        G.ihakR.bigupKumak = dR("dil_bihak") 'dibc 급여대상금액 중 비급여
        G.ihakR.selectKumak = dR("dil_s_ihak") 'disc 급여대상금액 중 선택진료

        G.jongR.bonKumak = dR("dil_gjong") 'dilja 급여대상금액
        G.jongR.chungKumak = dR("dil_gjongchung") 'dilja 급여대상금액
        G.jongR.allKumak = dR("dil_gjongall") 'dilja 급여대상금액
        G.jongR.bigupKumak = dR("dil_bjong") 'dibc 급여대상금액 중 비급여
        G.jongR.selectKumak = dR("dil_s_jong") 'disc 급여대상금액 중 선택진료

        G.bloodR.bonKumak = dR("dil_gblood") 'dilja 급여대상금액
        G.bloodR.chungKumak = dR("dil_gbloodchung") 'dilja 급여대상금액
        G.bloodR.allKumak = dR("dil_gbloodall") 'dilja 급여대상금액
        G.bloodR.bigupKumak = dR("dil_bblood") 'dibc 급여대상금액 중 비급여
        G.bloodR.selectKumak = dR("dil_s_blood") 'disc 급여대상금액 중 선택진료

        G.ctR.bonKumak = dR("dil_gct") 'dilja 급여대상금액
        G.ctR.chungKumak = dR("dil_gctchung") 'dilja 급여대상금액
        G.ctR.allKumak = dR("dil_gctall") 'dilja 급여대상금액
        G.ctR.bigupKumak = dR("dil_bct") 'dibc 급여대상금액 중 비급여
        G.ctR.selectKumak = dR("dil_s_ct") 'disc 급여대상금액 중 선택진료

        G.mriR.bonKumak = dR("dil_gmri") 'dilja 급여대상금액
        G.mriR.chungKumak = dR("dil_gmrichung") 'dilja 급여대상금액
        G.mriR.allKumak = dR("dil_gmriall") 'dilja 급여대상금액
        G.mriR.bigupKumak = dR("dil_bmri") 'dibc 급여대상금액 중 비급여
        G.mriR.selectKumak = dR("dil_s_mri") 'disc 급여대상금액 중 선택진료

        G.petR.bonKumak = dR("dil_gpet") 'dilja 급여대상금액
        G.petR.chungKumak = dR("dil_gpetchung") 'dilja 급여대상금액
        G.petR.allKumak = dR("dil_gpetall") 'dilja 급여대상금액
        G.petR.bigupKumak = dR("dil_bpet") 'dibc 급여대상금액 중 비급여
        G.petR.selectKumak = dR("dil_s_pet") 'disc 급여대상금액 중 선택진료

        G.sonoR.bonKumak = dR("dil_gsono") 'dilja 급여대상금액
        G.sonoR.chungKumak = dR("dil_gsonochung") 'dilja 급여대상금액
        G.sonoR.allKumak = dR("dil_gsonoall") 'dilja 급여대상금액
        G.sonoR.bigupKumak = dR("dil_bsono") 'dibc 급여대상금액 중 비급여
        G.sonoR.selectKumak = dR("dil_s_sono") 'disc 급여대상금액 중 선택진료

        G.boR.bonKumak = dR("dil_gbo") 'dilja 급여대상금액
        G.boR.chungKumak = dR("dil_gbochung") 'dilja 급여대상금액
        G.boR.allKumak = dR("dil_gboall") 'dilja 급여대상금액
        G.boR.bigupKumak = dR("dil_bbo") 'dibc 급여대상금액 중 비급여
        G.boR.selectKumak = dR("dil_s_bo") 'disc 급여대상금액 중 선택진료

        G.kitaR.bonKumak = dR("dil_gkita") 'dilja 급여대상금액
        G.kitaR.chungKumak = dR("dil_gkitachung") 'dilja 급여대상금액
        G.kitaR.allKumak = dR("dil_gkitaall") 'dilja 급여대상금액
        G.kitaR.bigupKumak = dR("dil_bkita") 'dibc 급여대상금액 중 비급여
        G.kitaR.selectKumak = dR("dil_s_kita") 'disc 급여대상금액 중 선택진료

        G.ldrgR.bonKumak = dR("dil_gldrg") 'dilja 급여대상금액
        G.ldrgR.chungKumak = dR("dil_gldrgchung") 'dilja 급여대상금액
        G.ldrgR.allKumak = dR("dil_gldrgall") 'dilja 급여대상금액
        G.ldrgR.bigupKumak = dR("dil_bldrg") 'dibc 급여대상금액 중 비급여
        G.ldrgR.selectKumak = dR("dil_s_ldrg") 'disc 급여대상금액 중 선택진료

        ' The three categories here read columns spelled with "han" (hansisul, hanmulri,
        ' hanchupyak), while the fields are named hsisul, hmulri and hchupyak. Match on the column
        ' names when changing them, not on the field names.
        G.hsisulR.bonKumak = dR("dil_ghansisul") 'dilja 급여대상금액
        G.hsisulR.chungKumak = dR("dil_ghansisulchung")
        G.hsisulR.allKumak = dR("dil_ghansisulall") 'dilja 급여대상금액
        G.hsisulR.bigupKumak = dR("dil_bhansisul") 'dibc 급여대상금액 중 비급여
        G.hsisulR.selectKumak = dR("dil_s_hansisul") 'disc 급여대상금액 중 선택진료

        G.hmulriR.bonKumak = dR("dil_ghanmulri") 'dilja 급여대상금액
        G.hmulriR.chungKumak = dR("dil_ghanmulrichung")
        G.hmulriR.allKumak = dR("dil_ghanmulriall") 'dilja 급여대상금액
        G.hmulriR.bigupKumak = dR("dil_bhanmulri") 'dibc 급여대상금액 중 비급여
        G.hmulriR.selectKumak = dR("dil_s_hanmulri") 'disc 급여대상금액 중 선택진료

        G.hchupyakR.bonKumak = dR("dil_ghanchupyak") 'dilja 급여대상금액
        G.hchupyakR.chungKumak = dR("dil_ghanchupyakchung")
        G.hchupyakR.allKumak = dR("dil_ghanchupyakall") 'dilja 급여대상금액
        G.hchupyakR.bigupKumak = dR("dil_bhanchupyak") 'dibc 급여대상금액 중 비급여
        G.hchupyakR.selectKumak = dR("dil_s_hanchupyak") 'disc 급여대상금액 중 선택진료

        G.belowR.bonKumak = dR("dil_gbelow") 'dilja 급여대상금액
        G.belowR.chungKumak = dR("dil_gbelowchung") 'dilja 급여대상금액
        G.belowR.allKumak = dR("dil_gbelowall") 'dilja 급여대상금액
        G.belowR.bigupKumak = dR("dil_bbelow") 'dibc 급여대상금액 중 비급여
        G.belowR.selectKumak = dR("dil_s_below") 'disc 급여대상금액 중 선택진료

        G.npR.bonKumak = dR("dil_gnp") 'dilja 급여대상금액
        G.npR.chungKumak = dR("dil_gnpchung") 'dilja 급여대상금액
        G.npR.allKumak = dR("dil_gnpall") 'dilja 급여대상금액
        G.npR.bigupKumak = dR("dil_bnp") 'dibc 급여대상금액 중 비급여
        G.npR.selectKumak = dR("dil_s_np") 'disc 급여대상금액 중 선택진료

        ' These column names mix "Chong" and "chong". DataRow lookup by name falls back to a
        ' case-insensitive match, so both spellings resolve as long as no two columns differ only
        ' by case.
        G.ldrgchongR.bonKumak = dR("dil_gldrgChong") 'dilja 급여대상금액
        G.ldrgchongR.chungKumak = dR("dil_gldrgchongchung")
        G.ldrgchongR.allKumak = dR("dil_gldrgChongall") 'dilja 급여대상금액
        G.ldrgchongR.bigupKumak = dR("dil_bldrgChong") 'dibc 급여대상금액 중 비급여
        G.ldrgchongR.selectKumak = dR("dil_s_ldrgchong") 'disc 급여대상금액 중 선택진료

        G.wdrgR.bonKumak = dR("dil_gwdrg") 'dilja 급여대상금액
        G.wdrgR.chungKumak = dR("dil_gwdrgchung") 'dilja 급여대상금액
        G.wdrgR.allKumak = dR("dil_gwdrgall") 'dilja 급여대상금액
        G.wdrgR.bigupKumak = dR("dil_bwdrg") 'dibc 급여대상금액 중 비급여
        G.wdrgR.selectKumak = dR("dil_s_wdrg") 'disc 급여대상금액 중 선택진료

        G.drgR.bonKumak = dR("dil_gdrg") 'dilja 급여대상금액
        G.drgR.chungKumak = dR("dil_gdrgchung") 'dilja 급여대상금액
        G.drgR.allKumak = dR("dil_gdrgall") 'dilja 급여대상금액
        G.drgR.bigupKumak = dR("dil_bdrg") 'dibc 급여대상금액 중 비급여
        G.drgR.selectKumak = dR("dil_s_drg") 'disc 급여대상금액 중 선택진료

        ' The total uses the suffix "chong" in place of a category name and follows the same
        ' five-column pattern as each category.
        G.totalR.bonKumak = dR("dil_gchong")
        G.totalR.chungKumak = dR("dil_gchongchung")
        G.totalR.allKumak = dR("dil_gchongall")
        G.totalR.bigupKumak = dR("dil_bchong")
        G.totalR.selectKumak = dR("dil_s_chong")

        ' Appending "" turns a DBNull into an empty string before Trim, so this is the only field
        ' read here that accepts a null column.
        G.bonIndex = Trim(dR("dil_bonindex") & "") '본인부담분류
        G.Ilsu = dR("dil_ilsu") '지역별 일수
        G.Schong = dR("dil_schong") '전액본인부담금율
        G.ChongKumak = dR("dil_chongkumak") '총금액
        G.bonKumak = dR("dil_bonkumak") '본인부담금
        G.chungKumak = dR("dil_chungkumak") '보호자 본인부담금
        G.bigupKumak = dR("dil_bigupkumak") '비급여금액
        G.jangKumak = dR("dil_jangkumak") '장기요양금
        G.jiwonKumak = dR("dil_jiwonkumak") '지원금액
        G.allKumak = dR("dil_allkumak") '전체금액
        G.allChongKumak = dR("dil_allchongkumak") '전체접수금액
        G.aChongKumak = dR("dil_achongkumak") 'A급여 총금액
        G.bChongKumak = dR("dil_bchongkumak") 'BC급여 총금액
        G.bChungKumak = dR("dil_bchungkumak") 'BC급여 총금액
        G.pregKumak = dR("dil_pregkumak") '임신출산진료비
        G.pregBigup = dR("dil_pregbigup") '임신출산진료비 중 비급여
        G.daebulKumak = dR("dil_daebulkumak") '대불금
        G.sangKumak = dR("dil_sangkumak") '상환금
        G.drugMargin = dR("dil_drugmargin") '의약품 관리료
        G.bbonKumak = dR("dil_bbonkumak") 'B/C 급여 본인부담금
        G.pchongKumak = dR("dil_pchongkumak") 'Pre 급여 총금액
        G.pchungKumak = dR("dil_pchungkumak") 'Pre 급여 총금액 중 보호자부담금
        G.pbonKumak = dR("dil_pbonkumak") 'Pre 급여 본인부담금
        G.pbchungKumak = dR("dil_pbchungkumak") 'Pre 급여 본인부담금 중 보호자부담금
        detailItemListReadFromDr = G
    End Function


    ''' <summary>
    ''' Loads the diagnoses whose ddl_dlauto equals dlAuto into ddlR, ordered by ddl_seq. Returns
    ''' True only when at least one row is found. The array is 1-based: index 0 is left as a default
    ''' record and the rows fill 1 to UBound. Three rows give ddlR(0..3), with ddlR(1) holding the
    ''' lowest sequence.
    ''' </summary>
    Public Function detailDiseaseListReadFromAuto(dlAuto As Double, ByRef ddlR() As detailDiseaseListRecord) As Boolean
        Dim dT As DataTable
        Dim mainStr As String
        Dim G As Integer = 0
        ' The array is cleared and then sized to one slot, so the caller never gets back the array
        ' it passed in, even when nothing is found. On False, ddlR holds only the unused slot 0.
        ddlR = Nothing
        ReDim Preserve ddlR(0)
        mainStr = " SELECT * FROM detaildiseaselist "
        mainStr = mainStr & " WHERE ddl_dlauto = " & dlAuto & " "

        ' Array position follows this order, so without it index 1 would no longer be the first
        ' diagnosis in sequence.
        mainStr = mainStr & " ORDER BY ddl_seq ASC "

        dT = modCommon.My_SELECT(modCommon.myCon, mainStr, modCommon.WSREC.DBDir)
        ' An empty result returns False. Callers should test the return value or UBound(ddlR) = 0
        ' before reading ddlR(1).
        If (dT.Rows.Count < 1) Then
            dT.Dispose()
            dT = Nothing
            detailDiseaseListReadFromAuto = False
            Exit Function
        End If
        For Each dR As DataRow In dT.Rows
            ' The counter is raised before use so the first row lands at index 1 and slot 0 stays
            ' empty.
            G = G + 1
            ' The array grows by one element per row; Preserve keeps the records already read.
            ReDim Preserve ddlR(G)
            ddlR(G) = detailDiseaseListReadFromDr(dR)
        Next
        dT.Dispose()
        dT = Nothing
        detailDiseaseListReadFromAuto = True
    End Function

End Class
