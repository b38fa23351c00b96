' Turns database rows for a detail record into in-memory record structures, and loads a detail
' record's child rows by its parent auto value. Both ...FromAuto functions build a SELECT string,
' run it through My_SELECT on myCon and WSREC.DBDir, then hand each returned DataRow to a
' ...FromDr mapper. Both return False when the query yields no rows and dispose the table on every
' path. Option Strict Off lets the numeric columns below be assigned as Object and converted
' implicitly to the field types.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports ixdeRelStructure.clsCalculateStructure.structSet
Imports ixdeRelStructure.clsCalculateStructure.dataSet
Imports pelnodexRefInterface.IReference
Imports System.Data
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports pelnodexModels.models
Imports pelnodexModCommon.modCommon


Partial Public Class clsCalculate
    ''' <summary>
    ''' Builds a detailListRecord field by field from a detaillist row. Text columns are
    ''' concatenated with "" so a DBNull becomes an empty string before Trim. Numeric columns such
    ''' as dl_auto and the amount columns are assigned directly, so a null in one of them makes the
    ''' implicit conversion throw.
    ''' </summary>
    Public Function detailListReadFromDr(ByVal dR As System.Data.DataRow) As detailListRecord
        detailListReadFromDr = New detailListRecord

        With detailListReadFromDr
            .Auto = dR("dl_auto")
            .Saup = Trim(dR("dl_saup") & "")
            .Weibgu = Trim(dR("dl_weibgu") & "")
            .Chart = Trim(dR("dl_chart") & "")
            .Yuhyung = Trim(dR("dl_yuhyung") & "")
            .Jinchal = Trim(dR("dl_jinchal") & "")
            .Ymd = Trim(dR("dl_ymd") & "")
            .Ibymd = Trim(dR("dl_ibymd") & "")
            .Fymd = Trim(dR("dl_fymd") & "")
            .Lymd = Trim(dR("dl_lymd") & "")
            .dataIndex = Trim(dR("dl_dataindex") & "")
            .Suname = Trim(dR("dl_suname") & "")
            .Sex = Trim(dR("dl_sex") & "")
            .Age = Trim(dR("dl_age") & "")
            .bsCode = Trim(dR("dl_bscode") & "")
            .Gonghyu = Trim(dR("dl_gonghyu") & "")
            .Kwamok = Trim(dR("dl_kwamok") & "")
            .drgCode = Trim(dR("dl_drgcode") & "")
            .Jongbl = Trim(dR("dl_jongbl") & "")
            .saupKiho = Trim(dR("dl_saupkiho") & "")
            .saupMyung = Trim(dR("dl_saupmyung") & "")
            .Gongsang = Trim(dR("dl_gongsang") & "")
            .Ilsu = dR("dl_ilsu")
            .chongKumak = dR("dl_chongkumak")
            .chungKumak = dR("dl_chungkumak")
            .bonKumak = dR("dl_bonkumak")
            .bigupKumak = dR("dl_bigupkumak")
            .jangKumak = dR("dl_jangkumak")
            .jiwonKumak = dR("dl_jiwonkumak")
            .pregKumak = dR("dl_pregkumak")
            .pregBigup = dR("dl_pregbigup")
            .daebulKumak = dR("dl_daebulkumak")
            .sangKumak = dR("dl_sangkumak")
            .all100 = dR("dl_all100")
            .Chong = dR("dl_chong")
            .bChung = dR("dl_bchung")
            .aChong = dR("dl_achong")
            .bChong = dR("dl_bchong")
            .drugMargin = dR("dl_drugmargin")
            .sChong = dR("dl_schong")
            .bbonKumak = dR("dl_bbonkumak")
            .bobonKumak = dR("dl_bobonkumak")
            .sbonKumak = dR("dl_sbonkumak")
            .pchongKumak = dR("dl_pchongkumak")
            .pbonKumak = dR("dl_pbonkumak")
            .pchungKumak = dR("dl_pchungkumak")
            .pbchungKumak = dR("dl_pbchungkumak")
            .Duty = Trim(dR("dl_duty") & "")
            .vCode = Trim(dR("dl_vcode") & "")
            .guadianName = Trim(dR("dl_guadianname") & "")
            .guadianRelation = Trim(dR("dl_guadianrelation") & "")
            .Chamgo = Trim(dR("dl_chamgo") & "")
            .Pymd = Trim(dR("dl_pymd") & "")
            .Dc = Trim(dR("dl_dc") & "")
            .inUser = Trim(dR("dl_inuser") & "")
            .upUser = Trim(dR("dl_upuser") & "")
            .dcUser = Trim(dR("dl_dcuser") & "")
            .inDate = Trim(dR("dl_indate") & "")
            .upDate = Trim(dR("dl_update") & "")
            .dcDate = Trim(dR("dl_dcdate") & "")
            .Etc1 = Trim(dR("dl_etc1") & "")
            ' Meonheo is not read from its own column; it always carries the same trimmed text as
            ' Etc1.
            .Meonheo = .Etc1
            .Etc2 = Trim(dR("dl_etc2") & "")
            ' Val reads only the leading numeric part of the text. For example, "1500" gives 1500,
            ' "12.5x" gives 12.5, and an empty Etc2 gives 0, so this never throws on bad text.
            .coronaBigupKumak = Val(.Etc2)
            .Etc3 = Trim(dR("dl_etc3") & "")
            .coronaBigupJiwonKumak = Val(.Etc3)
            .Etc4 = Trim(dR("dl_etc4") & "")
            .Etc5 = Trim(dR("dl_etc5") & "")
        End With
    End Function

    ''' <summary>
    ''' Fills dclR with the detailcodelist rows whose dcl_dlauto matches dlAuto, starting at index
    ''' 1. Slot 0 is left as a default record, so the row count equals UBound(dclR). For example,
    ''' three matching rows give an array of four elements, with the rows in 1 to 3.
    ''' </summary>
    Public Function detailCodeListReadFromAuto(ByVal dlAuto As Double, ByRef dclR() As detailCodeListRecord) As Boolean
        Dim myDt As DataTable
        Dim mySql As String

        Dim n As Integer = 0

        ' Resets the ByRef array so a caller never sees entries left from an earlier call. When no
        ' rows are found it returns a one-element array with False.
        dclR = Nothing
        ReDim dclR(0)

        mySql = " SELECT * FROM detailcodelist "
        ' dlAuto is turned into text by concatenation. For example, 1234 becomes "WHERE dcl_dlauto
        ' = 1234".
        mySql = mySql & " WHERE dcl_dlauto = " & dlAuto & " "

        myDt = My_SELECT(myCon, mySql, WSREC.DBDir)
        If myDt.Rows.Count < 1 Then
            myDt.Dispose()
            myDt = Nothing
            Return False
        End If

        For Each myDr As DataRow In myDt.Rows
            n += 1
            ' The array grows by one element per row, copying its contents each time.
            ReDim Preserve dclR(n)
            dclR(n) = detailCodeListReadFromDr(myDr)
        Next

        myDt.Dispose()
        myDt = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Initialize runs before any field is set, so fields this mapper does not assign keep their
    ''' initialized values. Text columns get the same DBNull-to-empty handling as the detail list
    ''' mapper.
    ''' </summary>
    Public Function detailCodeListReadFromDr(ByVal dR As System.Data.DataRow) As detailCodeListRecord
        detailCodeListReadFromDr = New detailCodeListRecord
        detailCodeListReadFromDr.Initialize()

        With detailCodeListReadFromDr
            .dlAuto = dR("dcl_dlauto")
            .Seq = dR("dcl_seq")
            .ysCode = Trim(dR("dcl_yscode") & "")
            .yCode = Trim(dR("dcl_ycode") & "")
            .ysMyung = Trim(dR("dcl_ysmyung") & "")
            .Yakgu = Trim(dR("dcl_yakgu") & "")
            .hCode = Trim(dR("dcl_hcode") & "")
            .mCode = Trim(dR("dcl_mcode") & "")
            .Gasan = Trim(dR("dcl_gasan") & "")
            .ysGu = Trim(dR("dcl_ysgu") & "")
            .Gu = Trim(dR("dcl_gu") & "")
            .Wecode = Trim(dR("dcl_wecode") & "")
            ' These count and amount columns are assigned without conversion, so a null value here
            ' fails instead of defaulting to zero.
            .Ilto = dR("dcl_ilto")
            .Haesu = dR("dcl_haesu")
            .Chongto = dR("dcl_chongto")
            .hToyak = dR("dcl_htoyak")
            .Danga = dR("dcl_danga")
            .Kumak = dR("dcl_kumak")
            .mDanga = dR("dcl_mdanga")
            .cDanga = dR("dcl_cdanga")
            .drugMargin = dR("dcl_drugmargin")
            .addCode = Trim(dR("dcl_addcode") & "")
            .bonKumak = dR("dcl_bonkumak")
            .chungKumak = dR("dcl_chungkumak")
            .allKumak = dR("dcl_allkumak")
            .selectKumak = dR("dcl_selectkumak")
            .bigupKumak = dR("dcl_bigupkumak")
            .Fymd = Trim(dR("dcl_fymd") & "")
            .Lymd = Trim(dR("dcl_lymd") & "")
            .dpGubun = Trim(dR("dcl_dpgubun") & "")
            .dpCode = Trim(dR("dcl_dpcode") & "")
            .dpYoyangkiho = Trim(dR("dcl_dpyoyangkiho") & "")
            .ohCode = Trim(dR("dcl_ohcode") & "")
            .omCode = Trim(dR("dcl_omcode") & "")
            .Saup = Trim(dR("dcl_saup") & "")
            .Hanbang = Trim(dR("dcl_hanbang") & "")
        End With
    End Function

    ''' <summary>
    ''' Loads the single detailitemlist record for dlAuto into dilR. dilR is initialized first, so
    ''' on a False return the caller still holds an initialized record rather than stale data.
    ''' </summary>
    Public Function detailItemListReadFromAuto(ByVal dlAuto As Double, ByRef dilR As detailItemListRecord) As Boolean
        Dim myDt As DataTable
        Dim mySql As String

        dilR.Initialize()

        mySql = " SELECT * FROM detailitemlist "
        mySql = mySql & " WHERE dil_dlauto = " & dlAuto & " "

        myDt = My_SELECT(myCon, mySql, WSREC.DBDir)
        If myDt.Rows.Count < 1 Then
            myDt.Dispose()
            myDt = Nothing
            Return False
        End If

        ' Only the first returned row is used, and any further rows with the same dil_dlauto are
        ' ignored.
        dilR = detailItemListReadFromDr(myDt.Rows(0))
        myDt.Dispose()
        myDt = Nothing

        Return True
    End Function

End Class
