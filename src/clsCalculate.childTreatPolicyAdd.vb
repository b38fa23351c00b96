' Adds helpers to the partial calculation class: turning any sequence into a DataTable by
' reflection, pricing a code, adding an age-based child code to a treatment, and folding a
' difference amount into the totals. The code pricer calls jkDangaSeek first and then either
' converts or rounds the result. The child add calls ysAdd and appends its record to adR.jyR.
Imports pelnodexRefInterface.clsREF
Imports ixdeRelStructure.clsCalculateStructure
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon.modCommon
Imports pelnodexModels.pelnodexModels
Imports ixdeRel.clsCalculate
Imports ixdeRel.clsKibon
Imports ixdeRel.clsYSCode

Imports System.Runtime.CompilerServices

Partial Public Class clsCalculate
   ''' <summary>
   ''' Columns come from the first item's properties, and each row is filled by property name. An
   ''' empty sequence gives a table with no columns and no rows.
   ''' </summary>
   Private Function LINQToDataTable(ByVal iEnum As System.Collections.IEnumerable) As DataTable
      'Create the datatable
      Dim tbl As New DataTable
      tbl.TableName = "LINQDataTable"

      'Setup the datatable columns
      For Each itm As Object In iEnum
         'Get the properties for this itm
         Dim props As System.Reflection.PropertyInfo() = itm.GetType.GetProperties()

         'Add the columns
         If tbl.Columns.Count = 0 Then
            For Each pi As System.Reflection.PropertyInfo In props
               tbl.Columns.Add(pi.Name, pi.PropertyType)
            Next
         End If

         'Add the itm to the datatable
         Dim row As DataRow = tbl.NewRow()
         For Each pi As System.Reflection.PropertyInfo In props
            Dim v As Object = pi.GetValue(itm, Nothing)
            ' Nothing is stored as DBNull.Value, the DataTable's marker for a missing value.
            row(pi.Name) = If(v Is Nothing, DBNull.Value, v)
         Next
         tbl.Rows.Add(row)
      Next

      Return tbl
   End Function
   Public Function codeDangaCalculate(ysCode As String, Ymd As String, Yakgu As String, notJumsu As String, ByRef Danga As Double, baseJumsu As Double, Yuhyung As String, ByRef Gu As String, Optional tHanbang As Boolean = False) As Double

      Danga = jkDangaSeek(ysCode, Ymd, Yuhyung, Gu, Danga, , , tHanbang)

      ' Only when Yakgu is "1" and notJumsu is not "1" is the price converted through
      ' jumsuDangGaesan with baseJumsu; otherwise it is only rounded. Either way the result is
      ' written back to Danga and also returned.
      If Trim(Yakgu) = "1" And Trim(notJumsu) <> "1" Then '약가산
         Danga = jumsuDangGaesan(Ymd, Danga, baseJumsu, "0")
      Else
         Danga = RoundD(Danga)
      End If

      codeDangaCalculate = Danga

   End Function
   Public Sub childTreatPolicyAdd(ByRef adR As calculateDateRecord, Chojae As String)

      Dim ysCode As String
      Dim jyR As jyRecord, index As Integer

      jyR = New jyRecord
      Select Case UCase(Chojae)

         Case "1", "3", "5" '완치, 중지, 종결
            Select Case Trim(adR.jrR.examIndex)
               Case "1", "2", "3", "4"
               Case Else
                  ' Nai 1 gives JA200, any other value up to 3 (0 included) gives JA201, and 4 or
                  ' more adds nothing.
                  Select Case adR.swR.Nai
                     Case 1
                        ysCode = "JA200"
                     Case Is <= 3
                        ysCode = "JA201"
                     Case Else
                        ysCode = ""
                  End Select

                  If Trim(ysCode) <> "" Then
                     If ysAdd(ysCode, adR.jrR, jyR, False, 0, , , , , , False, "0", ) Then
                        ' Grows the array by one slot and keeps the existing entries. Jy9 is then
                        ' copied from the new record's Jkymd.
                        index = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(index)
                        adR.jyR(index) = jyR
                        adR.jyR(index).Jy9 = adR.jyR(index).Jkymd
                     End If
                  End If

            End Select

      End Select

   End Sub
   Public Sub pDiffBonCalculate(ByRef totR As totalRecord)
      ' For example, a pDiffChongKumak of 1000 adds 900 to pBonKumak and the remaining 100 to
      ' pChungKumak.
      totR.pDiffBonKumak = RoundD(totR.pDiffChongKumak * 0.9, 1, True, "-")
      totR.pChongKumak = RoundD(totR.pChongKumak + totR.pDiffChongKumak, 1, True, "-")
      totR.pBonKumak = RoundD(totR.pBonKumak + totR.pDiffBonKumak, 1, True, "-")

      totR.pChungKumak = RoundD(totR.pChungKumak + (totR.pDiffChongKumak - totR.pDiffBonKumak), 1, True, "-")

   End Sub
End Class
