''' <summary>
''' Defines the value-type records that the calculation library and its callers pass back and forth.
''' Each record is a set of public fields, and most have an Initialize that resets strings to "",
''' numbers to 0 and Booleans to False, allocates the array fields and runs Initialize on nested
''' records. A caller declares a record, calls Initialize, fills the keys it knows and passes the
''' record on for the library to complete. The example does this with rvSubjectListStructure, and
''' with a calculateDateRecord for each visit. Assigning a record copies its scalar and
''' nested-record fields, but the copies share their array and object fields.
''' </summary>
Public Class clsCalculateStructure

    ''' <summary>
    ''' Bundles an array of per-day calculateDateRecord entries in adsR with record-wide
    ''' counterparts of what each day also carries (dsR, hkR, sntR, swR, totR, trR, suJungji). It
    ''' also holds the patient records wjR, itR and apiR, the day counts jinryoIlsu and mediIlsu,
    ''' and preCheckMessage. Declared with New, its arrays are Nothing and its nested strings are
    ''' unset, so Initialize has to run before any index or nested field is read.
    ''' </summary>
    Public Structure accountCalculateRecord
        ''' <summary>
        ''' Each element is a full calculateDateRecord. The single element that Initialize creates
        ''' is a bare default, because ReDim does not call calculateDateRecord.Initialize. That
        ''' element's arrays and the DataSets in its cdsR stay Nothing until its own Initialize
        ''' runs.
        ''' </summary>
        Public adsR() As calculateDateRecord
        Public apiR As accountPatientInfoRecord
        Public clR As calculateListRecord
        Public dsR() As diseaseRecord
        ''' <summary>
        ''' After Initialize this is a 21-by-11 grid with bounds 0..20 and 0..10, the same shape as
        ''' calculateDateRecord.hkR, so cells can be copied between the two index for index.
        ''' hKumakRecord holds only Doubles, so every cell starts at 0 with no further setup.
        ''' </summary>
        Public hkR(,) As hKumakRecord
        Public itR As ittRecord
        Public jinryoIlsu As Integer
        Public mediIlsu As Integer
        ''' <summary>
        ''' Initialize sets this to "" so it can be appended to or compared without a Nothing check.
        ''' VB's = treats Nothing and "" as equal, but calling a member such as Length on Nothing
        ''' throws.
        ''' </summary>
        Public preCheckMessage As String
        Public sntR As snTotalRecord
        Public suJungji As String
        Public swR As swRecord
        Public totR As totalRecord
        Public trR() As treatmentRecord
        Public wjR As wjtRecord
        ''' <summary>
        ''' Resets the record in place. The ReDim lines build new arrays instead of clearing the old
        ''' ones. A copy of this record taken before the call keeps the previous arrays and their
        ''' contents, and a copy taken afterwards shares the new ones.
        ''' </summary>
        Public Sub Initialize()
            ' Leaves one element at index 0. Adding entries later needs ReDim Preserve, because a
            ' plain ReDim would drop what is already stored.
            ReDim adsR(0)
            apiR.Initialize()
            clR.Initialize()
            ' diseaseRecord has no Initialize, so every string field of the single element created
            ' here stays Nothing.
            ReDim dsR(0)
            ' Allocates a fresh grid instead of zeroing the old one in place. The bounds (20, 10)
            ' must stay in step with calculateDateRecord.hkR if cells are copied across by index.
            ReDim hkR(20, 10)
            itR.Initialize()
            jinryoIlsu = 0
            mediIlsu = 0
            preCheckMessage = ""
            sntR.Initialize()
            suJungji = ""
            swR.Initialize()
            totR.Initialize()
            ' One treatmentRecord element with default fields: its Booleans are False, its numbers
            ' 0 and its strings Nothing until treatmentRecord.Initialize is called on it.
            ReDim trR(0)
            wjR.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Patient summary holding strings plus a numeric Age. Age is a Double here, while
    ''' detailListRecord and jyRecord keep Age as a String, so moving it between them needs a
    ''' conversion; CStr turns 34.0 into "34", and CDbl turns "34" back into 34.0 but fails on "".
    ''' </summary>
    Public Structure accountPatientInfoRecord
        Public Age As Double
        Public birthDay As String
        Public bsCode As String
        Public Chart As String
        Public Eymd As String
        Public Gongsang As String
        Public Jinchal As String
        Public Jongbl As String
        Public Jumin As String
        Public Saup As String
        Public SaupKiho As String
        Public Sex As String
        Public Suname As String
        Public Symd As String
        Public Weibgu As String
        Public Yuhyung As String
        ''' <summary>
        ''' Clears the fields of a reused record. A record created with New already has Age at 0 but
        ''' has Nothing strings; VB's = compares those equal to "", but a string method called on
        ''' them throws.
        ''' </summary>
        Public Sub Initialize()
            Age = 0
            birthDay = ""
            bsCode = ""
            Chart = ""
            Eymd = ""
            Gongsang = ""
            Jinchal = ""
            Jongbl = ""
            Jumin = ""
            Saup = ""
            SaupKiho = ""
            Sex = ""
            Suname = ""
            Symd = ""
            Weibgu = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Flat record of strings with two Double fields, Auto and wjAuto, and free-text slots Etc1 to
    ''' Etc5. Its acceptNO, Chymd, Jongbl, Jungno, Kwange, Okymd, Pibojumin, Piboname, Sagoymd,
    ''' SaupKiho, Sungkiho, Upchemyung and vouchNO fields are also strings in wjtRecord under the
    ''' same names, so values move between the two by direct assignment.
    ''' </summary>
    Public Structure bhRecord
        Public acceptNO As String
        Public Auto As Double
        Public Chart As String
        Public Chymd As String
        Public encType As String
        Public Etc1 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Jongbl As String
        Public Jungno As String
        Public Kwange As String
        Public Okymd As String
        Public Pibojumin As String
        Public Piboname As String
        Public Sagoymd As String
        Public SaupKiho As String
        Public Sungkiho As String
        Public Upchemyung As String
        Public Username As String
        Public vouchNO As String
        Public wjAuto As Double
        Public Yuhyung As String
        Public Sub Initialize()
            acceptNO = ""
            Auto = 0
            Chart = ""
            Chymd = ""
            encType = ""
            Etc1 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Jongbl = ""
            Jungno = ""
            Kwange = ""
            Okymd = ""
            Pibojumin = ""
            Piboname = ""
            Sagoymd = ""
            SaupKiho = ""
            Sungkiho = ""
            Upchemyung = ""
            Username = ""
            vouchNO = ""
            wjAuto = 0
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Most fields come in sets that share a prefix: inCert, inDate, inSign and inUser, with the
    ''' same four endings for up, dc, req and rep. There are also free slots Etc1 to Etc10. Auto and
    ''' itAuto are the only numeric fields, both Doubles, and everything else is a string.
    ''' </summary>
    Public Structure bshRecord
        Public Auto As Double
        Public bsCode As String
        Public Chart As String
        Public Dc As String
        Public dcCert As String
        Public dcDate As String
        Public dcSign As String
        Public dcUser As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public fromBsCode As String
        Public fromJinchal As String
        Public Gubun As String
        Public Ibymd As String
        Public inCert As String
        Public inDate As String
        Public inSign As String
        Public inUser As String
        Public itAuto As Double
        Public Jinchal As String
        Public repCert As String
        Public repDate As String
        Public Reply As String
        Public repSign As String
        Public repUser As String
        Public reqCert As String
        Public reqDate As String
        Public reqSign As String
        Public Request As String
        Public reqUser As String
        Public Sayu As String
        Public Status As String
        ''' <summary>
        ''' Inside this structure the name Time refers to this field. Initialize's Time = ""
        ''' therefore clears the field and does not reach the Microsoft.VisualBasic Time property.
        ''' </summary>
        Public Time As String
        Public upCert As String
        Public upDate As String
        Public upSign As String
        Public upUser As String
        Public Ymd As String
        Public Sub Initialize()
            Auto = 0
            bsCode = ""
            Chart = ""
            Dc = ""
            dcCert = ""
            dcDate = ""
            dcSign = ""
            dcUser = ""
            Etc1 = ""
            Etc10 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            fromBsCode = ""
            fromJinchal = ""
            Gubun = ""
            Ibymd = ""
            inCert = ""
            inDate = ""
            inSign = ""
            inUser = ""
            itAuto = 0
            Jinchal = ""
            repCert = ""
            repDate = ""
            Reply = ""
            repSign = ""
            repUser = ""
            reqCert = ""
            reqDate = ""
            reqSign = ""
            Request = ""
            reqUser = ""
            Sayu = ""
            Status = ""
            Time = ""
            upCert = ""
            upDate = ""
            upSign = ""
            upUser = ""
            Ymd = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Holds three DataSet references. Records copied from this one share the same DataSet objects,
    ''' so tables added through one copy are visible through the others.
    ''' </summary>
    Public Structure calculateDataSetRecord
        Public baseDS As DataSet
        Public ibwonDS As DataSet
        Public jinryoDS As DataSet
        ''' <summary>
        ''' A record created with New has all three references set to Nothing; this call is what
        ''' makes them usable. Calling it again swaps in new empty DataSets and leaves any tables
        ''' already loaded on the old objects, which other copies may still hold.
        ''' </summary>
        Public Sub Initialize()
            baseDS = New DataSet
            ibwonDS = New DataSet
            jinryoDS = New DataSet
        End Sub
    End Structure

    ''' <summary>
    ''' Holds everything dateCalculate works on for one visit row. The example's PriceDay
    ''' initializes the record and fills it in this order: jrR from the visit row, kbysR and hinfoR
    ''' from values in jrR, and jsR through skReadFromTerm. patientConditionCheck and then
    ''' jyReadDate take the whole record, dateCalculate runs last, and totR then holds the figures
    ''' the example prints. Moving a step earlier would hand it the "" and 0 left by Initialize.
    ''' </summary>
    Public Structure calculateDateRecord
        Public adrgCode As String
        ''' <summary>
        ''' careR and msg4R are both message4Record. Initialize clears each one separately, and
        ''' assigning one to the other copies the fields instead of linking them.
        ''' </summary>
        Public careR As message4Record
        ''' <summary>
        ''' Each call to Initialize gives this field three new DataSets, so every visit in
        ''' PriceDay's loop starts with its own empty DataSets.
        ''' </summary>
        Public cdsR As calculateDataSetRecord
        ''' <summary>
        ''' Counters and flags held in a checkRecord; all are 0 or False after Initialize.
        ''' </summary>
        Public chkR As checkRecord
        Public drgCode As String
        ''' <summary>
        ''' Holds one default diseaseRecord after Initialize, with Nothing strings, since
        ''' diseaseRecord has no Initialize of its own.
        ''' </summary>
        Public dsR() As diseaseRecord
        ''' <summary>
        ''' PriceDay replaces this with the result of hospitalInfoRead for jrR.Saup and the visit
        ''' day, so jrR has to be read first.
        ''' </summary>
        Public hinfoR As hospitalInfoDateRecord
        ''' <summary>
        ''' Has the same 21-by-11 shape as accountCalculateRecord.hkR once Initialize has run.
        ''' </summary>
        Public hkR(,) As hKumakRecord
        Public jcR() As jcRecord
        ''' <summary>
        ''' For each row of the visit query, PriceDay assigns this from jrReadFromRs. It then reads
        ''' Saup and Yuhyung from it for kibonRead and hospitalInfoRead, and Jinchal for
        ''' skReadFromTerm, and the day report prints its Ymd, Jinchal and Chart.
        ''' </summary>
        Public jrR As jrRecord
        Public jsKwamok As String
        ''' <summary>
        ''' PriceDay passes this directly to skReadFromTerm before jyReadDate reads the orders. It
        ''' starts as one default jsRecord after Initialize.
        ''' </summary>
        Public jsR() As jsRecord
        ''' <summary>
        ''' A jyRecord array that starts with one default element. That element's cgR and Sanjung
        ''' arrays are Nothing until jyRecord.Initialize runs on it.
        ''' </summary>
        Public jyR() As jyRecord
        Public kbR() As kbRecord
        ''' <summary>
        ''' PriceDay sets this from kibonRead with jrR.Saup, the visit day and jrR.Yuhyung. The
        ''' Initialize values only survive if that call is skipped.
        ''' </summary>
        Public kbysR As kibonRecord
        Public Kwamok As String
        Public ldrgCode As String
        Public msg4R As message4Record
        Public sldrgCode As String
        Public sntR As snTotalRecord
        Public suJungji As String
        ''' <summary>
        ''' A per-day swRecord, separate from the swR that PriceDay passes to skReadFromTerm and
        ''' patientConditionCheck.
        ''' </summary>
        Public swR As swRecord
        Public tKwamok As String
        ''' <summary>
        ''' After dateCalculate, the example prints chongKumak, bonKumak and chungKumak from this
        ''' field as the total, patient and insurer amounts.
        ''' </summary>
        Public totR As totalRecord
        Public trR() As treatmentRecord
        ''' <summary>
        ''' Must run before the record goes to any library call, because New leaves every array, and
        ''' the DataSets in cdsR, as Nothing. PriceDay calls it on a fresh record inside the row
        ''' loop, so no per-visit state carries from one row to the next.
        ''' </summary>
        Public Sub Initialize()
            adrgCode = ""
            careR.Initialize()
            cdsR.Initialize()
            chkR.Initialize()
            drgCode = ""
            ReDim dsR(0)
            hinfoR.Initialize()
            ReDim hkR(20, 10)
            ReDim jcR(0)
            jrR.Initialize()
            jsKwamok = ""
            ReDim jsR(0)
            ReDim jyR(0)
            ReDim kbR(0)
            kbysR.Initialize()
            Kwamok = ""
            ldrgCode = ""
            msg4R.Initialize()
            sldrgCode = ""
            sntR.Initialize()
            suJungji = ""
            swR.Initialize()
            tKwamok = ""
            totR.Initialize()
            ReDim trR(0)
        End Sub
    End Structure

    ''' <summary>
    ''' Flat set of keys and flags. All fields are strings except chAuto, itAuto and prevBonKumak,
    ''' which are Doubles. bohunGubun, Chart, chAuto, Chojae, FIbymd, Gongsang, Ibymd, itAuto,
    ''' Jinchal, Kwamok, sangGubun, Saup, Startymd, Teymd and Yuhyung also exist in ittRecord with
    ''' the same types, so those can be assigned across directly.
    ''' </summary>
    Public Structure calculateListRecord
        Public bohunGubun As String
        Public Chart As String
        Public chAuto As Double
        Public Chojae As String
        Public coronaIndex As String
        Public Eymd As String
        Public FIbymd As String
        Public Gongsang As String
        Public Ibymd As String
        Public itAuto As Double
        Public Jabo As String
        Public Jinchal As String
        Public Kwamok As String
        Public Pregnant As String
        Public prevBonKumak As Double
        Public sangGubun As String
        Public Saup As String
        Public Startymd As String
        Public Symd As String
        Public Teymd As String
        Public Weibgu As String
        Public Yuhyung As String
        Public Sub Initialize()
            bohunGubun = ""
            Chart = ""
            chAuto = 0
            Chojae = ""
            coronaIndex = ""
            Eymd = ""
            FIbymd = ""
            Gongsang = ""
            Ibymd = ""
            itAuto = 0
            Jabo = ""
            Jinchal = ""
            Kwamok = ""
            Pregnant = ""
            prevBonKumak = 0
            sangGubun = ""
            Saup = ""
            Startymd = ""
            Symd = ""
            Teymd = ""
            Weibgu = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Element type of jyRecord.cgR. Duplicate is a Boolean and GnDup and Seq are Integers; the
    ''' other fields are strings.
    ''' </summary>
    Public Structure chamgoRecord
        Public Chamgo As String
        Public Duplicate As Boolean
        Public GnDup As Integer
        Public Gyobu As String
        Public jKey As String
        Public Seq As Integer
        Public spCode As String
        Public spGubun As String
        Public Ymd As String
        ''' <summary>
        ''' jyRecord.Initialize creates the cgR element without calling this method, so that element
        ''' has Nothing strings until this runs on it.
        ''' </summary>
        Public Sub Initialize()
            Chamgo = ""
            Duplicate = False
            GnDup = 0
            Gyobu = ""
            jKey = ""
            Seq = 0
            spCode = ""
            spGubun = ""
            Ymd = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Counters and flags held per day in calculateDateRecord.chkR. Some day counts are Integers,
    ''' while choCnt, choSimCnt, choSimDisCnt, jaeCnt, jaeSimCnt, jaeSimDisCnt, fd100InjDay,
    ''' fd500InjDay, fd1000InjDay, imInjDay, ivInjDay and ivsInjDay are Doubles. Moving a Double
    ''' into an Integer field with CInt rounds to even, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public Structure checkRecord
        Public choCnt As Double
        Public choSimCnt As Double
        Public choSimDisCnt As Double
        Public drugExist As Boolean
        Public etcInjDay As Integer
        Public fd1000InjDay As Double
        Public fd100InjDay As Double
        Public fd500InjDay As Double
        Public herbsDay As Integer
        Public ibEmMedDay As Integer
        Public ibImMedDay As Integer
        Public ibImMedDayH As Integer
        Public ibPackMedDay As Integer
        Public ibTotDay As Integer
        Public ibTotDayH As Integer
        Public imInjDay As Double
        Public injKeepDay As Integer
        Public injTotDay As Integer
        Public inMedExist As Boolean
        Public inMedExistH As Boolean
        Public ivInjDay As Double
        Public ivsInjDay As Double
        Public jaeCnt As Double
        Public jaeSimCnt As Double
        Public jaeSimDisCnt As Double
        Public medKeepDay As Integer
        Public medKeepDayH As Integer
        Public outEmMedDay As Integer
        Public outImMedDay As Integer
        ''' <summary>
        ''' A Boolean, unlike the Integer and Double day fields around it, so it can only record
        ''' whether something happened, not a count.
        ''' </summary>
        Public pulvDay As Boolean
        Public selfInjDay As Integer
        Public teDrugExist As Boolean
        Public teEmMedDay As Integer
        Public teIbMedDay As Integer
        Public teImMedDay As Integer
        Public teImMedDayH As Integer
        Public teMedDay As Integer
        Public teMedDay2 As Integer
        Public teMedDay2H As Integer
        Public teMedDayH As Integer
        Public teMedExist As Boolean
        Public teMedExistH As Boolean
        Public teOutMedDay As Integer
        Public tePackMedDay As Integer
        Public weEmMedDay As Integer
        Public weEmTotMedDay As Integer
        Public weImMedDay As Integer
        Public weImMedDayH As Integer
        Public wePackMedDay As Integer
        Public weTotDay As Integer
        Public weTotDayH As Integer
        ''' <summary>
        ''' Resets every counter to 0 and every flag to False. calculateDateRecord.Initialize calls
        ''' this, so a freshly initialized day record starts with clean counts.
        ''' </summary>
        Public Sub Initialize()
            choCnt = 0
            choSimCnt = 0
            choSimDisCnt = 0
            drugExist = False
            etcInjDay = 0
            fd1000InjDay = 0
            fd100InjDay = 0
            fd500InjDay = 0
            herbsDay = 0
            ibEmMedDay = 0
            ibImMedDay = 0
            ibImMedDayH = 0
            ibPackMedDay = 0
            ibTotDay = 0
            ibTotDayH = 0
            imInjDay = 0
            injKeepDay = 0
            injTotDay = 0
            inMedExist = False
            inMedExistH = False
            ivInjDay = 0
            ivsInjDay = 0
            jaeCnt = 0
            jaeSimCnt = 0
            jaeSimDisCnt = 0
            medKeepDay = 0
            medKeepDayH = 0
            outEmMedDay = 0
            outImMedDay = 0
            pulvDay = False
            selfInjDay = 0
            teDrugExist = False
            teEmMedDay = 0
            teIbMedDay = 0
            teImMedDay = 0
            teImMedDayH = 0
            teMedDay = 0
            teMedDay2 = 0
            teMedDay2H = 0
            teMedDayH = 0
            teMedExist = False
            teMedExistH = False
            teOutMedDay = 0
            tePackMedDay = 0
            weEmMedDay = 0
            weEmTotMedDay = 0
            weImMedDay = 0
            weImMedDayH = 0
            wePackMedDay = 0
            weTotDay = 0
            weTotDayH = 0
        End Sub
    End Structure

    ''' <summary>
    ''' Flat row that mixes Double amounts and string codes; Seq is its only Integer. Chongto is a
    ''' Double here but an Integer in jyRecord, treatmentRecord, kbRecord and rvTrStructure. Moving
    ''' it from here into one of those rounds it, and a value beyond the Integer range would
    ''' overflow.
    ''' </summary>
    Public Structure detailCodeListRecord
        Public addCode As String
        Public allKumak As Double
        Public bigupKumak As Double
        Public bonKumak As Double
        Public cDanga As Double
        ''' <summary>
        ''' Stored as a Double; see the record comment for how this differs from the Integer Chongto
        ''' fields elsewhere.
        ''' </summary>
        Public Chongto As Double
        Public chungKumak As Double
        Public Danga As Double
        Public dlAuto As Double
        Public dpCode As String
        Public dpGubun As String
        Public dpYoyangkiho As String
        Public drugMargin As Double
        Public Fymd As String
        Public Gasan As String
        Public Gu As String
        Public Haesu As Double
        Public Hanbang As String
        Public hCode As String
        Public Htoyak As Double
        Public Ilto As Double
        Public Kumak As Double
        Public Lymd As String
        Public mCode As String
        Public mDanga As Double
        Public ohCode As String
        Public omCode As String
        Public Saup As String
        Public selectKumak As Double
        Public Seq As Integer
        Public Wecode As String
        Public Yakgu As String
        Public yCode As String
        Public ysCode As String
        Public ysGu As String
        Public ysMyung As String
        Public Sub Initialize()
            addCode = ""
            allKumak = 0
            bigupKumak = 0
            bonKumak = 0
            cDanga = 0
            Chongto = 0
            chungKumak = 0
            Danga = 0
            dlAuto = 0
            dpCode = ""
            dpGubun = ""
            dpYoyangkiho = ""
            drugMargin = 0
            Fymd = ""
            Gasan = ""
            Gu = ""
            Haesu = 0
            Hanbang = ""
            hCode = ""
            Htoyak = 0
            Ilto = 0
            Kumak = 0
            Lymd = ""
            mCode = ""
            mDanga = 0
            ohCode = ""
            omCode = ""
            Saup = ""
            selectKumak = 0
            Seq = 0
            Wecode = ""
            Yakgu = ""
            yCode = ""
            ysCode = ""
            ysGu = ""
            ysMyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Row of string codes with numeric dlAuto (Double) and Seq (Integer). dlAuto is also a Double
    ''' in detailCodeListRecord and detailItemListRecord, so the three records carry it with the
    ''' same type.
    ''' </summary>
    Public Structure detailDiseaseListRecord
        Public dlAuto As Double
        Public docKind As String
        Public docMeonheo As String
        Public Kwamok As String
        Public Part As String
        Public Result As String
        Public Sanghae As String
        Public Seq As Integer
        Public skCode As String
        Public skMyung As String
        Public SpecialCode As String
        Public Symd As String
        Public Sub Initialize()
            dlAuto = 0
            docKind = ""
            docMeonheo = ""
            Kwamok = ""
            Part = ""
            Result = ""
            Sanghae = ""
            Seq = 0
            skCode = ""
            skMyung = ""
            SpecialCode = ""
            Symd = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Totals for one item list: Double amounts, an Integer Ilsu, a string bonIndex and a set of
    ''' snTotalSubRecord groups. The group names parallel those in snTotalRecord (belowR and
    ''' belowKumak, ctR and CT, totalR and Total, ldrgchongR and ldrgChongKum, and so on).
    ''' snTotalRecord also has certKumak and gasanKumak, which have no match here.
    ''' </summary>
    Public Structure detailItemListRecord
        Public aChongKumak As Double
        Public allChongKumak As Double
        Public allKumak As Double
        Public bBonKumak As Double
        Public bChongKumak As Double
        Public bChungKumak As Double
        Public belowR As snTotalSubRecord
        Public bigupKumak As Double
        Public bloodR As snTotalSubRecord
        ''' <summary>
        ''' A string here, as in totalRecord and snTotalRecord, but a Double in jyRecord and
        ''' treatmentRecord. Moving it between those pairs needs a conversion, and CDbl fails on the
        ''' "" that Initialize leaves.
        ''' </summary>
        Public bonIndex As String
        Public bonKumak As Double
        Public boR As snTotalSubRecord
        Public chongKumak As Double
        Public chungKumak As Double
        Public ctR As snTotalSubRecord
        Public DaebulKumak As Double
        Public dietR As snTotalSubRecord
        Public dlAuto As Double
        Public drgR As snTotalSubRecord
        Public drugMargin As Double
        Public hchupyakR As snTotalSubRecord
        Public hmulriR As snTotalSubRecord
        Public hsisulR As snTotalSubRecord
        Public ib1R As snTotalSubRecord
        Public ib2R As snTotalSubRecord
        Public ibR As snTotalSubRecord
        Public ihakR As snTotalSubRecord
        Public Ilsu As Integer
        Public jaeryoR As snTotalSubRecord
        Public jangKumak As Double
        Public jinR As snTotalSubRecord
        Public jiwonKumak As Double
        Public jongR As snTotalSubRecord
        Public jusa1R As snTotalSubRecord
        Public jusa2R As snTotalSubRecord
        Public kitaR As snTotalSubRecord
        Public labR As snTotalSubRecord
        Public ldrgchongR As snTotalSubRecord
        Public ldrgR As snTotalSubRecord
        Public machiR As snTotalSubRecord
        Public mriR As snTotalSubRecord
        Public npR As snTotalSubRecord
        Public pBChungKumak As Double
        Public pBonKumak As Double
        Public pChongKumak As Double
        Public pChungKumak As Double
        Public petR As snTotalSubRecord
        Public pregBigup As Double
        Public pregKumak As Double
        Public sangKumak As Double
        Public sChong As Double
        Public sonoR As snTotalSubRecord
        Public susulR As snTotalSubRecord
        Public totalR As snTotalSubRecord
        Public toyak1R As snTotalSubRecord
        Public toyak2R As snTotalSubRecord
        Public wdrgR As snTotalSubRecord
        Public xraychiryoR As snTotalSubRecord
        Public xrayR As snTotalSubRecord
        ''' <summary>
        ''' Calls Initialize on each snTotalSubRecord group. On a new record that only re-zeroes
        ''' Doubles that are already 0, but on a reused record it clears every group.
        ''' </summary>
        Public Sub Initialize()
            aChongKumak = 0
            allChongKumak = 0
            allKumak = 0
            bBonKumak = 0
            bChongKumak = 0
            bChungKumak = 0
            belowR.Initialize()
            bigupKumak = 0
            bloodR.Initialize()
            bonIndex = ""
            bonKumak = 0
            boR.Initialize()
            chongKumak = 0
            chungKumak = 0
            ctR.Initialize()
            DaebulKumak = 0
            dietR.Initialize()
            dlAuto = 0
            drgR.Initialize()
            drugMargin = 0
            hchupyakR.Initialize()
            hmulriR.Initialize()
            hsisulR.Initialize()
            ib1R.Initialize()
            ib2R.Initialize()
            ibR.Initialize()
            ihakR.Initialize()
            Ilsu = 0
            jaeryoR.Initialize()
            jangKumak = 0
            jinR.Initialize()
            jiwonKumak = 0
            jongR.Initialize()
            jusa1R.Initialize()
            jusa2R.Initialize()
            kitaR.Initialize()
            labR.Initialize()
            ldrgchongR.Initialize()
            ldrgR.Initialize()
            machiR.Initialize()
            mriR.Initialize()
            npR.Initialize()
            pBChungKumak = 0
            pBonKumak = 0
            pChongKumak = 0
            pChungKumak = 0
            petR.Initialize()
            pregBigup = 0
            pregKumak = 0
            sangKumak = 0
            sChong = 0
            sonoR.Initialize()
            susulR.Initialize()
            totalR.Initialize()
            toyak1R.Initialize()
            toyak2R.Initialize()
            wdrgR.Initialize()
            xraychiryoR.Initialize()
            xrayR.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Wide row of Double amounts and string keys; Ilsu is its only Integer, and Age is stored as a
    ''' String. Its amount fields bBonKumak, bigupKumak, boBonKumak, pBonKumak, sBonKumak and sChong
    ''' also appear in snTotalRecord with the same Double type.
    ''' </summary>
    Public Structure detailListRecord
        Public aChong As Double
        ''' <summary>
        ''' A String, while accountPatientInfoRecord, itRecord and jrRecord hold Age as a Double.
        ''' </summary>
        Public Age As String
        Public all100 As Double
        Public Auto As Double
        Public bBonKumak As Double
        Public bChong As Double
        Public bChung As Double
        Public bigupKumak As Double
        Public boBonKumak As Double
        Public bonKumak As Double
        Public bsCode As String
        Public Chamgo As String
        Public Chart As String
        Public Chong As Double
        Public chongKumak As Double
        Public chungKumak As Double
        Public coronaBigupJiwonKumak As Double
        Public coronaBigupKumak As Double
        Public DaebulKumak As Double
        Public dataIndex As String
        Public Dc As String
        Public dcDate As String
        Public dcUser As String
        Public drgCode As String
        Public drugMargin As Double
        Public Duty As String
        Public Etc1 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Fymd As String
        Public Gonghyu As String
        Public Gongsang As String
        Public guadianName As String
        Public guadianRelation As String
        Public Ibymd As String
        Public Ilsu As Integer
        Public inDate As String
        Public inUser As String
        Public jangKumak As Double
        Public Jinchal As String
        Public jiwonKumak As Double
        Public Jongbl As String
        Public Kwamok As String
        Public Lymd As String
        Public Meonheo As String
        Public pBChungKumak As Double
        Public pBonKumak As Double
        Public pChongKumak As Double
        Public pChungKumak As Double
        Public pregBigup As Double
        Public pregKumak As Double
        Public Pymd As String
        Public sangKumak As Double
        Public Saup As String
        Public SaupKiho As String
        Public saupMyung As String
        Public sBonKumak As Double
        Public sChong As Double
        Public Sex As String
        Public Suname As String
        Public upDate As String
        Public upUser As String
        Public vCode As String
        Public Weibgu As String
        Public Ymd As String
        Public Yuhyung As String
        Public Sub Initialize()
            aChong = 0
            Age = ""
            all100 = 0
            Auto = 0
            bBonKumak = 0
            bChong = 0
            bChung = 0
            bigupKumak = 0
            boBonKumak = 0
            bonKumak = 0
            bsCode = ""
            Chamgo = ""
            Chart = ""
            Chong = 0
            chongKumak = 0
            chungKumak = 0
            coronaBigupJiwonKumak = 0
            coronaBigupKumak = 0
            DaebulKumak = 0
            dataIndex = ""
            Dc = ""
            dcDate = ""
            dcUser = ""
            drgCode = ""
            drugMargin = 0
            Duty = ""
            Etc1 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Fymd = ""
            Gonghyu = ""
            Gongsang = ""
            guadianName = ""
            guadianRelation = ""
            Ibymd = ""
            Ilsu = 0
            inDate = ""
            inUser = ""
            jangKumak = 0
            Jinchal = ""
            jiwonKumak = 0
            Jongbl = ""
            Kwamok = ""
            Lymd = ""
            Meonheo = ""
            pBChungKumak = 0
            pBonKumak = 0
            pChongKumak = 0
            pChungKumak = 0
            pregBigup = 0
            pregKumak = 0
            Pymd = ""
            sangKumak = 0
            Saup = ""
            SaupKiho = ""
            saupMyung = ""
            sBonKumak = 0
            sChong = 0
            Sex = ""
            Suname = ""
            upDate = ""
            upUser = ""
            vCode = ""
            Weibgu = ""
            Ymd = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Has no Initialize, so an instance made with New or by ReDim starts with every field Nothing.
    ''' Comparisons with = still treat those fields as "", but Trim, Substring or Length on them
    ''' throw NullReferenceException, so code that calls string members must check first.
    ''' </summary>
    Public Structure diseaseRecord
        Public Chakgyungro As String
        Public docKind As String
        Public docMeonheo As String
        Public drgGubun As String
        Public engMyung As String
        Public Ibgyungro As String
        Public Jinchal As String
        Public Jungji As String
        Public Kwamok As String
        Public Part As String
        Public Rein As String
        Public Result As String
        Public Sanghae As String
        Public skCode As String
        Public skGubun As String
        Public skLDRG As String
        Public skMyung As String
        Public SpecialCode As String
        Public Susul As String
        Public Symd As String
    End Structure

    ''' <summary>
    ''' All the Jumsu groups (a_, b_, n_ and plain, each with numbered variants 1 to 4) are Doubles.
    ''' Ibsu is the one Integer, and the rest are strings. Sw3, Sw6, Sw37, Sw38 and Sw42 share their
    ''' names and String type with fields of swRecord, and jumDanga and yjumDanga are Doubles here
    ''' as in kibonRecord.
    ''' </summary>
    Public Structure drgBaseRecord
        Public a_Jumsu As Double
        Public a_Jumsu1 As Double
        Public a_Jumsu2 As Double
        Public a_Jumsu3 As Double
        Public a_Jumsu4 As Double
        Public addJumsu As Double
        Public Avg As Double
        Public b_Jumsu As Double
        Public b_Jumsu1 As Double
        Public b_Jumsu2 As Double
        Public b_Jumsu3 As Double
        Public b_Jumsu4 As Double
        Public Down As Double
        Public drgCode As String
        Public drgGasan1 As String
        Public drgGasan3 As String
        Public drgGonghyu As String
        Public drgName As String
        Public drgNight As String
        Public Etc1 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public exBonKumak As Double
        Public exChongKumak As Double
        Public exeptionIndex As String
        Public exKumak1 As Double
        Public exKumak2 As Double
        Public Gongsang As String
        Public i_Per As Double
        Public Ibsu As Integer
        Public ii_Per As Double
        Public jumDanga As Double
        Public Jumsu As Double
        Public Jumsu1 As Double
        Public Jumsu2 As Double
        Public Jumsu3 As Double
        Public Jumsu4 As Double
        Public ljumDanga As Double
        Public n_Jumsu As Double
        Public n_Jumsu1 As Double
        Public n_Jumsu2 As Double
        Public n_Jumsu3 As Double
        Public n_Jumsu4 As Double
        Public SpecialCode As String
        Public Sw3 As String
        Public Sw37 As String
        Public Sw38 As String
        Public Sw42 As String
        Public Sw6 As String
        Public Up As Double
        Public yjumDanga As Double
        Public Ymd As String
        Public Sub Initialize()
            a_Jumsu = 0
            a_Jumsu1 = 0
            a_Jumsu2 = 0
            a_Jumsu3 = 0
            a_Jumsu4 = 0
            addJumsu = 0
            Avg = 0
            b_Jumsu = 0
            b_Jumsu1 = 0
            b_Jumsu2 = 0
            b_Jumsu3 = 0
            b_Jumsu4 = 0
            Down = 0
            drgCode = ""
            drgGasan1 = ""
            drgGasan3 = ""
            drgGonghyu = ""
            drgName = ""
            drgNight = ""
            Etc1 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            exBonKumak = 0
            exChongKumak = 0
            exeptionIndex = ""
            exKumak1 = 0
            exKumak2 = 0
            Gongsang = ""
            i_Per = 0
            Ibsu = 0
            ii_Per = 0
            jumDanga = 0
            Jumsu = 0
            Jumsu1 = 0
            Jumsu2 = 0
            Jumsu3 = 0
            Jumsu4 = 0
            ljumDanga = 0
            n_Jumsu = 0
            n_Jumsu1 = 0
            n_Jumsu2 = 0
            n_Jumsu3 = 0
            n_Jumsu4 = 0
            SpecialCode = ""
            Sw3 = ""
            Sw37 = ""
            Sw38 = ""
            Sw42 = ""
            Sw6 = ""
            Up = 0
            yjumDanga = 0
            Ymd = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Ten Double fields with no Initialize, which is not needed: New and ReDim both give 0 for
    ''' each field. jyRecord and treatmentRecord carry Kumak1 to Kumak10 under the same names, also
    ''' as Doubles.
    ''' </summary>
    Public Structure hKumakRecord
        Public Kumak1 As Double
        Public Kumak10 As Double
        Public Kumak2 As Double
        Public Kumak3 As Double
        Public Kumak4 As Double
        Public Kumak5 As Double
        Public Kumak6 As Double
        Public Kumak7 As Double
        Public Kumak8 As Double
        Public Kumak9 As Double
    End Structure

    ''' <summary>
    ''' Settings for a date, returned by hospitalInfoRead in the example's PriceDay. Most fields are
    ''' strings; cookerCount, cookerEtcCount, dietitianCount, dietitianEtcCount and hinfoInfectGrade
    ''' are Integers, and is요양정신병원 is the only Boolean. Hangul field names are ordinary VB
    ''' identifiers and must be spelled exactly when looked up by name through reflection.
    ''' </summary>
    Public Structure hospitalInfoDateRecord
        Public cookerCount As Integer
        Public cookerDate As String
        Public cookerEtcCount As Integer
        Public cookerGrade As String
        Public dietitianCheck As String
        Public dietitianCount As Integer
        Public dietitianDate As String
        Public dietitianEtcCount As Integer
        Public dietitianGrade As String
        Public directCheck As String
        Public directDate As String
        Public doctorCheck As String
        Public doctorDate As String
        Public doctorGrade As String
        Public hiIINightTreat As String
        Public hiIIWeekDays As String
        Public hiII개문시간 As String
        Public hinfoCheck As String
        Public hinfoDate As String
        Public hinfoInfect As String
        Public hinfoInfectGasan As String
        Public hinfoInfectGrade As Integer
        Public hinfoLDRGQuality As String
        Public hinfoLockWardManage As String
        Public hinfoResClinic As String
        Public hinfoSecu As String
        Public hinfoSpecialCategory As String
        Public hinfoSpecialGrade As String
        Public hinfoTwinBed As String
        Public icuBabyCheck As String
        Public icuBabyDate As String
        Public icuBabyDoctors As String
        Public icuBabyGrade As String
        Public icuCheck As String
        Public icuChildCheck As String
        Public icuChildDate As String
        Public icuChildDoctors As String
        Public icuChildGrade As String
        Public icuDate As String
        Public icuDoctors As String
        Public icuGrade As String
        Public icuGrades As String
        Public is요양정신병원 As Boolean
        Public npDate As String
        Public npGrade As String
        Public nurseCheck1 As String
        Public nurseCheck2 As String
        Public nurseDate As String
        Public nurseGrade As String
        Public nurseGrades As String
        Public nurseLockWardEx As String
        Public nurseNight As String
        Public nurseNightOnly As String
        Public pharmacistCheck1 As String
        Public pharmacistCheck2 As String
        Public pharmacistCheck3 As String
        Public pharmacistCheck4 As String
        Public pharmacistDate As String
        Public qualityCheck1 As String
        Public qualityCheck2 As String
        Public qualityCheck3 As String
        Public qualityDate As String
        Public readingCheck As String
        Public readingDate As String
        Public readingMRITest As String
        Public readingMRIType As String
        Public regionCheck1 As String
        Public regionCheck2 As String
        Public regionDate As String
        Public selectCheck As String
        Public selectDate As String
        Public wdrgCheck1 As String
        Public wdrgCheck2 As String
        Public wdrgDate As String
        Public wdrgGrade As String
        ''' <summary>
        ''' calculateDateRecord.Initialize calls this, and PriceDay then replaces the whole record
        ''' with hospitalInfoRead's result.
        ''' </summary>
        Public Sub Initialize()
            cookerCount = 0
            cookerDate = ""
            cookerEtcCount = 0
            cookerGrade = ""
            dietitianCheck = ""
            dietitianCount = 0
            dietitianDate = ""
            dietitianEtcCount = 0
            dietitianGrade = ""
            directCheck = ""
            directDate = ""
            doctorCheck = ""
            doctorDate = ""
            doctorGrade = ""
            hiIINightTreat = ""
            hiIIWeekDays = ""
            hiII개문시간 = ""
            hinfoCheck = ""
            hinfoDate = ""
            hinfoInfect = ""
            hinfoInfectGasan = ""
            hinfoInfectGrade = 0
            hinfoLDRGQuality = ""
            hinfoLockWardManage = ""
            hinfoResClinic = ""
            hinfoSecu = ""
            hinfoSpecialCategory = ""
            hinfoSpecialGrade = ""
            hinfoTwinBed = ""
            icuBabyCheck = ""
            icuBabyDate = ""
            icuBabyDoctors = ""
            icuBabyGrade = ""
            icuCheck = ""
            icuChildCheck = ""
            icuChildDate = ""
            icuChildDoctors = ""
            icuChildGrade = ""
            icuDate = ""
            icuDoctors = ""
            icuGrade = ""
            icuGrades = ""
            is요양정신병원 = False
            npDate = ""
            npGrade = ""
            nurseCheck1 = ""
            nurseCheck2 = ""
            nurseDate = ""
            nurseGrade = ""
            nurseGrades = ""
            nurseLockWardEx = ""
            nurseNight = ""
            nurseNightOnly = ""
            pharmacistCheck1 = ""
            pharmacistCheck2 = ""
            pharmacistCheck3 = ""
            pharmacistCheck4 = ""
            pharmacistDate = ""
            qualityCheck1 = ""
            qualityCheck2 = ""
            qualityCheck3 = ""
            qualityDate = ""
            readingCheck = ""
            readingDate = ""
            readingMRITest = ""
            readingMRIType = ""
            regionCheck1 = ""
            regionCheck2 = ""
            regionDate = ""
            selectCheck = ""
            selectDate = ""
            wdrgCheck1 = ""
            wdrgCheck2 = ""
            wdrgDate = ""
            wdrgGrade = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Unlike most records here, Auto, itAuto and bonKumak are strings and Etc1 is a Double. Text
    ''' from this record has to be converted, for example with CDbl, before it goes into the Double
    ''' Auto of itRecord or the Double itAuto of calculateListRecord, and the "" that Initialize
    ''' leaves fails CDbl.
    ''' </summary>
    Public Structure ichRecord
        ''' <summary>
        ''' A string here, where the same name is a Double in most other records in this class.
        ''' </summary>
        Public Auto As String
        Public bonKumak As String
        Public Chart As String
        Public Dc As String
        Public dcCert As String
        Public dcDate As String
        Public dcSign As String
        Public dcUser As String
        Public Endymd As String
        ''' <summary>
        ''' The only numeric Etc slot across the records of this class; every other EtcN field is a
        ''' string.
        ''' </summary>
        Public Etc1 As Double
        Public Etc10 As String
        Public Etc11 As String
        Public Etc12 As String
        Public Etc13 As String
        Public Etc14 As String
        Public Etc15 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public Gubun As String
        Public Ibymd As String
        Public inCert As String
        Public inDate As String
        Public inSign As String
        Public inUser As String
        Public itAuto As String
        Public Jabo As String
        Public Kwamok As String
        Public lastRoom As String
        Public Sang As String
        Public Saup As String
        Public simChk As String
        Public Startymd As String
        Public Tetime As String
        Public toyakIlsu As String
        Public upCert As String
        Public upDate As String
        Public upSign As String
        Public upUser As String
        Public Yuhyung As String
        Public Sub Initialize()
            Auto = ""
            bonKumak = ""
            Chart = ""
            Dc = ""
            dcCert = ""
            dcDate = ""
            dcSign = ""
            dcUser = ""
            Endymd = ""
            Etc1 = 0
            Etc10 = ""
            Etc11 = ""
            Etc12 = ""
            Etc13 = ""
            Etc14 = ""
            Etc15 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            Gubun = ""
            Ibymd = ""
            inCert = ""
            inDate = ""
            inSign = ""
            inUser = ""
            itAuto = ""
            Jabo = ""
            Kwamok = ""
            lastRoom = ""
            Sang = ""
            Saup = ""
            simChk = ""
            Startymd = ""
            Tetime = ""
            toyakIlsu = ""
            upCert = ""
            upDate = ""
            upSign = ""
            upUser = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Numbers are Age, Auto, Ilsu and sangKumak, all Doubles. Everything else is a string,
    ''' including twenty free slots Etc1 to Etc20.
    ''' </summary>
    Public Structure itRecord
        Public Age As Double
        Public Auto As Double
        Public birthDay As String
        Public bsCode As String
        Public Chamgo As String
        Public Chamoney As String
        Public Chart As String
        Public Chojae As String
        Public Dc As String
        Public dcCert As String
        Public dcDate As String
        Public dcSign As String
        Public dcUser As String
        Public doLoad As String
        Public drgCode As String
        Public encType As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc11 As String
        Public Etc12 As String
        Public Etc13 As String
        Public Etc14 As String
        Public Etc15 As String
        Public Etc16 As String
        Public Etc17 As String
        Public Etc18 As String
        Public Etc19 As String
        Public Etc2 As String
        Public Etc20 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public Fymd As String
        Public Gongje As String
        Public Gongsang As String
        Public Group As String
        Public GuardianName As String
        Public GuardianName2 As String
        Public GuardianTel As String
        Public GuardianTel2 As String
        Public Gubun As String
        Public highRisk As String
        Public ibLoad As String
        Public Ibtime As String
        Public Ibymd As String
        Public Ilsu As Double
        Public inCert As String
        Public inDate As String
        Public Ing As String
        Public inSign As String
        Public Introducer As String
        Public Jinchal As String
        Public Jumin As String
        Public Np As String
        Public sangGubun As String
        Public sangKumak As Double
        Public Saup As String
        Public Sex As String
        Public Sikdae As String
        Public Suname As String
        Public teDaegi As String
        Public Tetime As String
        Public Teymd As String
        Public upCert As String
        Public upDate As String
        Public upSign As String
        Public upUser As String
        Public Username As String
        Public Sub Initialize()
            Age = 0
            Auto = 0
            birthDay = ""
            bsCode = ""
            Chamgo = ""
            Chamoney = ""
            Chart = ""
            Chojae = ""
            Dc = ""
            dcCert = ""
            dcDate = ""
            dcSign = ""
            dcUser = ""
            doLoad = ""
            drgCode = ""
            encType = ""
            Etc1 = ""
            Etc10 = ""
            Etc11 = ""
            Etc12 = ""
            Etc13 = ""
            Etc14 = ""
            Etc15 = ""
            Etc16 = ""
            Etc17 = ""
            Etc18 = ""
            Etc19 = ""
            Etc2 = ""
            Etc20 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            Fymd = ""
            Gongje = ""
            Gongsang = ""
            Group = ""
            GuardianName = ""
            GuardianName2 = ""
            GuardianTel = ""
            GuardianTel2 = ""
            Gubun = ""
            highRisk = ""
            ibLoad = ""
            Ibtime = ""
            Ibymd = ""
            Ilsu = 0
            inCert = ""
            inDate = ""
            Ing = ""
            inSign = ""
            Introducer = ""
            Jinchal = ""
            Jumin = ""
            Np = ""
            sangGubun = ""
            sangKumak = 0
            Saup = ""
            Sex = ""
            Sikdae = ""
            Suname = ""
            teDaegi = ""
            Tetime = ""
            Teymd = ""
            upCert = ""
            upDate = ""
            upSign = ""
            upUser = ""
            Username = ""
        End Sub
    End Structure

    ''' <summary>
    ''' In the example, PriceDay fills this through ibwonReadFromYmd only when an Ibymd was given.
    ''' It then passes the same record to jrQueryMaking, jrReadFromRs, skReadFromTerm,
    ''' patientConditionCheck, jyReadDate and dateCalculate for every visit of the day. Its ItN
    ''' fields are strings except It1, It15 and It30, which are Doubles, and the day counts mix
    ''' Integers (Ibwonilsu, Isoilsu, ldrgIlsu, prevIlsu, bedGradeIlsu) with Doubles (Icuilsu,
    ''' toyakIlsu, wDrgIlsu, lastRoomIlsu).
    ''' </summary>
    Public Structure ittRecord
        Public bedDay As String
        Public bedGradeIlsu As Integer
        Public bedReason As String
        Public bedReasonText As String
        Public bedTime As String
        Public bedYmd As String
        Public bohunGubun As String
        Public bsCode As String
        Public bsGubun As String
        Public bsYewe As String
        Public Byungsil As String
        Public Chamgo As String
        Public Chamoney As String
        Public Chart As String
        Public chAuto As Double
        Public Chojae As String
        Public Chungymd As String
        Public DaebulKumak As Double
        Public deferBed As String
        Public docKind As String
        Public docMeonheo As String
        Public doLoad As String
        Public dpCode As String
        Public drgCode As String
        Public Duty As String
        Public Endymd As String
        Public FIbymd As String
        Public fwIbymd As String
        Public Gongjae As String
        Public Gongsang As String
        Public Gubun As String
        Public highRisk As String
        Public ibGubun As String
        Public ibLoad As String
        Public Ibtime As String
        Public Ibwonilsu As Integer
        Public Ibymd As String
        Public IbYuhyung As String
        Public Icuilsu As Double
        Public Introducer As String
        Public Isoilsu As Integer
        Public It1 As Double
        Public It10 As String
        Public It12 As String
        Public It14 As String
        Public It15 As Double
        Public It16 As String
        Public It17 As String
        Public It18 As String
        Public It19 As String
        Public It2 As String
        Public It20 As String
        Public It21 As String
        Public It22 As String
        Public It23 As String
        Public It24 As String
        Public It25 As String
        Public It26 As String
        Public It27 As String
        Public It3 As String
        Public It30 As Double
        Public It4 As String
        Public It5 As String
        Public It6 As String
        Public It7 As String
        Public It8 As String
        Public It9 As String
        Public itAuto As Double
        Public itEtc1 As String
        Public itTeTime As String
        Public itTeymd As String
        ''' <summary>
        ''' PriceDay passes Jaboyn and Kwamok to jrQueryMaking even without an Ibymd. In that case
        ''' ibwonReadFromYmd is skipped and both hold the "" left by Initialize.
        ''' </summary>
        Public Jaboyn As String
        Public Jinchal As String
        Public Jongbl As String
        Public Kwamok As String
        Public lastRoom As String
        Public lastRoomIlsu As Double
        Public lDrg As String
        Public LDRGEnd As String
        Public LDRGGubun As String
        Public ldrgIlsu As Integer
        Public notDeferBed As String
        Public Np As String
        Public prevIlsu As Integer
        Public pState As String
        Public Pulv As String
        Public reInExIndex As String
        Public reInIndex As String
        Public Restrict As String
        Public Result As String
        Public Sang As String
        Public sangGubun As String
        Public sangKumak As Double
        Public sanjaeGubun As String
        Public Saup As String
        Public Sikdae As String
        Public sjHuhyu As String
        Public sjTending As String
        Public spyGubun As String
        Public Startymd As String
        Public teGubun As String
        Public TeStay As String
        Public Tetime As String
        Public Teymd As String
        Public TeYuhyung As String
        Public toyakIlsu As Double
        Public vCode As String
        Public wdrgFirstDate As String
        Public wDrgIlsu As Double
        Public wYKiho As String
        Public Yuhyung As String
        Public Sub Initialize()
            bedDay = ""
            bedGradeIlsu = 0
            bedReason = ""
            bedReasonText = ""
            bedTime = ""
            bedYmd = ""
            bohunGubun = ""
            bsCode = ""
            bsGubun = ""
            bsYewe = ""
            Byungsil = ""
            Chamgo = ""
            Chamoney = ""
            Chart = ""
            chAuto = 0
            Chojae = ""
            Chungymd = ""
            DaebulKumak = 0
            deferBed = ""
            docKind = ""
            docMeonheo = ""
            doLoad = ""
            dpCode = ""
            drgCode = ""
            Duty = ""
            Endymd = ""
            FIbymd = ""
            fwIbymd = ""
            Gongjae = ""
            Gongsang = ""
            Gubun = ""
            highRisk = ""
            ibGubun = ""
            ibLoad = ""
            Ibtime = ""
            Ibwonilsu = 0
            Ibymd = ""
            IbYuhyung = ""
            Icuilsu = 0
            Introducer = ""
            Isoilsu = 0
            It1 = 0
            It10 = ""
            It12 = ""
            It14 = ""
            It15 = 0
            It16 = ""
            It17 = ""
            It18 = ""
            It19 = ""
            It2 = ""
            It20 = ""
            It21 = ""
            It22 = ""
            It23 = ""
            It24 = ""
            It25 = ""
            It26 = ""
            It27 = ""
            It3 = ""
            It30 = 0
            It4 = ""
            It5 = ""
            It6 = ""
            It7 = ""
            It8 = ""
            It9 = ""
            itAuto = 0
            itEtc1 = ""
            itTeTime = ""
            itTeymd = ""
            Jaboyn = ""
            Jinchal = ""
            Jongbl = ""
            Kwamok = ""
            lastRoom = ""
            lastRoomIlsu = 0
            lDrg = ""
            LDRGEnd = ""
            LDRGGubun = ""
            ldrgIlsu = 0
            notDeferBed = ""
            Np = ""
            prevIlsu = 0
            pState = ""
            Pulv = ""
            reInExIndex = ""
            reInIndex = ""
            Restrict = ""
            Result = ""
            Sang = ""
            sangGubun = ""
            sangKumak = 0
            sanjaeGubun = ""
            Saup = ""
            Sikdae = ""
            sjHuhyu = ""
            sjTending = ""
            spyGubun = ""
            Startymd = ""
            teGubun = ""
            TeStay = ""
            Tetime = ""
            Teymd = ""
            TeYuhyung = ""
            toyakIlsu = 0
            vCode = ""
            wdrgFirstDate = ""
            wDrgIlsu = 0
            wYKiho = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Numeric fields are Dup and jyDup (Integers) and jrAuto (Double); the rest are strings.
    ''' sjcStructure has the same fields except that it drops Dd and Username and adds Dept and
    ''' inUser, so converting between the two is field by field over the shared names.
    ''' </summary>
    Public Structure jcRecord
        Public Chamgo As String
        Public Chart As String
        Public chGubun As String
        Public Dd As String
        Public Dup As Integer
        Public Etc1 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public inDate As String
        Public Jinchal As String
        Public jrAuto As Double
        Public jyDup As Integer
        Public Saup As String
        Public spCode As String
        Public spGubun As String
        Public Username As String
        Public Weibgu As String
        Public Ymd As String
        Public ysCode As String
        Public Yuhyung As String
        Public Sub Initialize()
            Chamgo = ""
            Chart = ""
            chGubun = ""
            Dd = ""
            Dup = 0
            Etc1 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            inDate = ""
            Jinchal = ""
            jrAuto = 0
            jyDup = 0
            Saup = ""
            spCode = ""
            spGubun = ""
            Username = ""
            Weibgu = ""
            Ymd = ""
            ysCode = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' The visit row, produced by jrReadFromRs from one DataRow of the query that jrQueryMaking
    ''' builds. The Doubles are Age, Auto, Bigub, Bon, Chong, Chongto, Chung, Gigan, Gyobu,
    ''' Jinryogye and teChongto; Toyak and otherCount are Integers and trustExist is a Boolean.
    ''' PriceDay reads Saup, Yuhyung and Jinchal from it to drive later calls.
    ''' </summary>
    Public Structure jrRecord
        Public Age As Double
        Public Auto As Double
        Public Bigub As Double
        Public birthDay As String
        Public bohunGubun As String
        Public Bon As Double
        Public Caltext As String
        Public Chart As String
        Public ChkTime As String
        Public Chojae As String
        Public Chong As Double
        Public Chongto As Double
        Public Chung As Double
        Public Dc As String
        Public dcCert As String
        Public dcDate As String
        Public dcUser As String
        Public Dd As String
        Public disNumber As String
        Public docCert As String
        Public docDate As String
        Public docJinchal As String
        Public docKind As String
        Public docMeonheo As String
        Public docUser As String
        Public Duty As String
        Public encType As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc11 As String
        Public Etc12 As String
        Public Etc13 As String
        Public Etc14 As String
        Public Etc15 As String
        Public Etc16 As String
        Public Etc17 As String
        Public Etc18 As String
        Public Etc19 As String
        Public Etc2 As String
        Public Etc20 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public examIndex As String
        Public exCode As String
        Public Gigan As Double
        Public Gongdong As String
        Public Gongje As String
        Public Gongsang As String
        ''' <summary>
        ''' A Double here but an Integer in jyRecord, treatmentRecord and kbRecord, and a String in
        ''' chamgoRecord and rvRefStructure.
        ''' </summary>
        Public Gyobu As Double
        Public herbs As String
        Public IJinchal As String
        Public IKwamok As String
        Public inCert As String
        Public inDate As String
        Public Jinchal As String
        Public jinchalName As String
        Public Jinryogye As Double
        Public jojeNotCalculate As String
        Public Jongbl As String
        Public Jr1 As String
        Public Jr11 As String
        Public Jr13 As String
        Public Jr18 As String
        Public Jr19 As String
        Public Jr2 As String
        Public Jr20 As String
        Public jrEtc7 As String
        Public jrEtc8 As String
        Public jrEtc9 As String
        Public Jumin As String
        Public Jungno As String
        Public Jy As String
        Public Kwamok As String
        Public NonConfront As String
        Public notInfectSupervision As String
        Public Np As String
        Public otherCount As Integer
        Public otherIndexes As String
        Public Piboname As String
        Public Pulv As String
        Public Rein As String
        Public Restrict As String
        Public Saup As String
        Public SaupKiho As String
        Public Sex As String
        Public Simsa As String
        Public sisulKiho As String
        Public sjGubun As String
        Public sjHuhyu As String
        Public skCode As String
        Public skKwamok As String
        Public Stat As String
        Public Suname As String
        Public teChongto As Double
        ''' <summary>
        ''' Within jrRecord the name Time resolves to this field, so the Time = "" in Initialize
        ''' clears it and does not set the system time through Microsoft.VisualBasic.
        ''' </summary>
        Public Time As String
        Public Toyak As Integer
        Public trustExist As Boolean
        Public trustJinryo As String
        Public upCert As String
        Public upDate As String
        Public upUser As String
        Public Username As String
        Public vCode As String
        Public Weibgu As String
        Public Yewe As String
        Public Ymd As String
        Public Yuhyung As String
        ''' <summary>
        ''' calculateDateRecord.Initialize calls this, but PriceDay then replaces jrR wholesale with
        ''' jrReadFromRs's result, so these defaults only remain when no row is read.
        ''' </summary>
        Public Sub Initialize()
            Age = 0
            Auto = 0
            Bigub = 0
            birthDay = ""
            bohunGubun = ""
            Bon = 0
            Caltext = ""
            Chart = ""
            ChkTime = ""
            Chojae = ""
            Chong = 0
            Chongto = 0
            Chung = 0
            Dc = ""
            dcCert = ""
            dcDate = ""
            dcUser = ""
            Dd = ""
            disNumber = ""
            docCert = ""
            docDate = ""
            docJinchal = ""
            docKind = ""
            docMeonheo = ""
            docUser = ""
            Duty = ""
            encType = ""
            Etc1 = ""
            Etc10 = ""
            Etc11 = ""
            Etc12 = ""
            Etc13 = ""
            Etc14 = ""
            Etc15 = ""
            Etc16 = ""
            Etc17 = ""
            Etc18 = ""
            Etc19 = ""
            Etc2 = ""
            Etc20 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            examIndex = ""
            exCode = ""
            Gigan = 0
            Gongdong = ""
            Gongje = ""
            Gongsang = ""
            Gyobu = 0
            herbs = ""
            IJinchal = ""
            IKwamok = ""
            inCert = ""
            inDate = ""
            Jinchal = ""
            jinchalName = ""
            Jinryogye = 0
            jojeNotCalculate = ""
            Jongbl = ""
            Jr1 = ""
            Jr11 = ""
            Jr13 = ""
            Jr18 = ""
            Jr19 = ""
            Jr2 = ""
            Jr20 = ""
            jrEtc7 = ""
            jrEtc8 = ""
            jrEtc9 = ""
            Jumin = ""
            Jungno = ""
            Jy = ""
            Kwamok = ""
            NonConfront = ""
            notInfectSupervision = ""
            Np = ""
            otherCount = 0
            otherIndexes = ""
            Piboname = ""
            Pulv = ""
            Rein = ""
            Restrict = ""
            Saup = ""
            SaupKiho = ""
            Sex = ""
            Simsa = ""
            sisulKiho = ""
            sjGubun = ""
            sjHuhyu = ""
            skCode = ""
            skKwamok = ""
            Stat = ""
            Suname = ""
            teChongto = 0
            Time = ""
            Toyak = 0
            trustExist = False
            trustJinryo = ""
            upCert = ""
            upDate = ""
            upUser = ""
            Username = ""
            vCode = ""
            Weibgu = ""
            Yewe = ""
            Ymd = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Element type of calculateDateRecord.jsR, which skReadFromTerm fills in the example. Dup is
    ''' an Integer, jrAuto is a Double and all other fields are strings. It shares many names with
    ''' rvDisStructure and diseaseRecord (skCode, skGubun, Symd, Part, Result), but rvDisStructure
    ''' has Seq and rlAuto where this has Dup and jrAuto.
    ''' </summary>
    Public Structure jsRecord
        Public Chakgyungro As String
        Public Chart As String
        Public Dd As String
        Public docKind As String
        Public docMeonheo As String
        Public drgGubun As String
        Public Dup As Integer
        Public engMyung As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public Ibgyungro As String
        Public Imperfect As String
        Public inDate As String
        Public Jinchal As String
        Public jrAuto As Double
        Public Js1 As String
        Public Js2 As String
        Public Jungji As String
        Public Kwamok As String
        Public notMain As String
        Public Part As String
        Public Rein As String
        Public Result As String
        Public Sanghae As String
        Public Saup As String
        Public skCode As String
        Public skDRG As String
        Public skGubun As String
        Public skMyung As String
        Public skSex As String
        Public SpecialCode As String
        Public Symd As String
        Public Username As String
        Public Weibgu As String
        Public Ymd As String
        Public Yuhyung As String
        Public Sub Initialize()
            Chakgyungro = ""
            Chart = ""
            Dd = ""
            docKind = ""
            docMeonheo = ""
            drgGubun = ""
            Dup = 0
            engMyung = ""
            Etc1 = ""
            Etc10 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            Ibgyungro = ""
            Imperfect = ""
            inDate = ""
            Jinchal = ""
            jrAuto = 0
            Js1 = ""
            Js2 = ""
            Jungji = ""
            Kwamok = ""
            notMain = ""
            Part = ""
            Rein = ""
            Result = ""
            Sanghae = ""
            Saup = ""
            skCode = ""
            skDRG = ""
            skGubun = ""
            skMyung = ""
            skSex = ""
            SpecialCode = ""
            Symd = ""
            Username = ""
            Weibgu = ""
            Ymd = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Element type of calculateDateRecord.jyR, which jyReadDate fills in the example. Besides
    ''' scalars it holds two arrays, cgR and Sanjung, and an Object field obj. Many fields have an
    ''' o-prefixed twin (Basis and oBasis, Chim and oChim, Chongto and oChongto, dpCode and
    ''' odpCode). Chongto and Gyobu are Integers, while detailCodeListRecord's Chongto and
    ''' jrRecord's Gyobu are Doubles.
    ''' </summary>
    Public Structure jyRecord
        Public actCert As String
        Public actDate As String
        Public actUser As String
        Public AddPct As Integer
        Public Age As String
        Public AgeDanwi As String
        Public Amp As String
        Public Auto As Double
        Public autoSuga As Boolean
        Public baseDanga As Double
        Public Basis As String
        Public bCode As String
        Public bedDay As String
        Public bedGubun As String
        Public bedIndex As String
        Public bedReason As String
        Public bedReasonText As String
        Public bedYmd As String
        Public Bigup As String
        Public bIlto As Double
        Public Bohoon As String
        ''' <summary>
        ''' A Double here and in treatmentRecord, but a String in totalRecord, snTotalRecord and
        ''' detailItemListRecord.
        ''' </summary>
        Public bonIndex As Double
        Public bonKumak As Double
        Public bonPercent As Double
        Public Bs As String
        ''' <summary>
        ''' Array of chamgoRecord. Initialize gives it one element whose strings are Nothing, since
        ''' ReDim does not run chamgoRecord.Initialize.
        ''' </summary>
        Public cgR() As chamgoRecord
        Public Chamgo As String
        Public Changed As String
        Public ChangeOrder As String
        Public Changeymd As String
        Public Chart As String
        Public Chim As String
        Public Chongto As Integer
        Public chungKumak As Double
        Public covMedType As String
        Public Danga As Double
        Public dayCnt As Integer
        Public Dc As String
        Public dcCert As String
        Public dcDate As String
        Public dCode As String
        Public dcUser As String
        Public Dd As String
        Public dIlto As Double
        Public docCert As String
        Public docDate As String
        Public docKind As String
        Public docMeonheo As String
        Public docUser As String
        Public dpCode As String
        Public dpGubun As String
        Public drgAddCode As String
        Public drgAddCodeName As String
        Public drgAddIbwonKumak As Double
        Public drgAddSuga As String
        Public drgBaseIbwonKumak As Double
        Public drgDanga As Double
        Public drgGubun As String
        Public drgIndex As String
        Public drgKumak As Double
        Public drgNotItem As String
        Public drgPCA As String
        Public drgPer As Double
        Public Dup As Integer
        Public Dur As String
        Public durNumber As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc11 As String
        Public Etc12 As String
        Public Etc13 As String
        Public Etc14 As String
        Public Etc15 As String
        Public Etc16 As String
        Public Etc17 As String
        Public Etc18 As String
        Public Etc19 As String
        Public Etc2 As String
        Public Etc20 As String
        Public Etc21 As String
        Public Etc22 As String
        Public Etc23 As String
        Public Etc24 As String
        Public Etc25 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public exCheck As String
        Public Extendcode As String
        Public Eymd As String
        Public Gasan As String
        Public gasanKumak As Double
        Public ghChk As String
        Public Giwang As String
        Public Gongsang As String
        Public gsChk As String
        Public Gu As String
        Public Gumsaymd As String
        Public Gyobu As Integer
        ''' <summary>
        ''' Haesu is a Double while its twin oHaesu is an Integer, so copying 1.5 into oHaesu gives
        ''' 2 and 2.5 gives 2 under VB's round-to-even conversion.
        ''' </summary>
        Public Haesu As Double
        Public Hanbang As String
        Public hCode As String
        Public hemoNot As String
        Public Htoyak As Double
        Public Hyul1 As String
        Public Hyul2 As String
        Public Hyul3 As String
        Public Ilto As Double
        Public inCert As String
        Public infectSupervision As String
        Public inJinchal As String
        Public isCorona As Boolean
        Public isInspect As Boolean
        Public isTrust As Boolean
        Public jCode As String
        Public Jinchal As String
        Public Jkymd As String
        Public jrAuto As Double
        Public jumDanga As Double
        Public Jumsu As Double
        Public Junyong As String
        Public JunyongMyung As String
        Public Jy1 As String
        Public Jy10 As String
        Public Jy14 As String
        Public Jy15 As String
        Public Jy16 As Double
        Public Jy17 As Double
        Public Jy18 As Double
        Public Jy19 As Double
        Public Jy2 As String
        Public Jy20 As String
        Public Jy21 As String
        Public Jy22 As String
        Public Jy23 As Double
        Public Jy24 As Double
        Public Jy25 As String
        Public Jy26 As String
        Public Jy27 As String
        Public Jy28 As String
        Public Jy29 As String
        Public Jy30 As String
        Public Jy31 As String
        Public Jy32 As String
        Public Jy34 As String
        Public Jy35 As String
        Public Jy36 As String
        Public Jy37 As String
        Public Jy38 As String
        Public Jy39 As Double
        Public Jy40 As String
        Public Jy6 As String
        Public Jy7 As String
        Public Jy9 As String
        Public jyEtc1 As String
        Public jyEtc3 As String
        Public jyEtc4 As String
        Public jyEtc5 As String
        Public Key As String
        Public Kind As String
        Public Kumak As Double
        Public Kumak1 As Double
        Public Kumak10 As Double
        Public Kumak2 As Double
        Public Kumak3 As Double
        Public Kumak4 As Double
        Public Kumak5 As Double
        Public Kumak6 As Double
        Public Kumak7 As Double
        Public Kumak8 As Double
        Public Kumak9 As Double
        Public Kwamok As String
        Public lIlto As Double
        Public maChk As String
        Public maxIlto As Double
        Public mcAuto As Double
        Public mCode As String
        Public mediSymd As String
        Public mIlto As Double
        Public MinusPct As Double
        Public Myung As String
        Public naiChk As String
        Public Neuro As String
        Public noinChk As String
        Public notActing As String
        Public notAmount As String
        Public NotJumsu As String
        Public NotLDRG As String
        Public notPayAdd As String
        Public NotPulv As String
        Public notWDrg As String
        Public npNot As String
        Public oAuto As Double
        Public oBasis As String
        ''' <summary>
        ''' Initialize does not assign obj, so calling Initialize on a reused record leaves whatever
        ''' object it already held.
        ''' </summary>
        Public obj As Object
        Public oChamgo As String
        Public oChim As String
        Public oChongto As Integer
        Public odpCode As String
        Public odpGubun As String
        Public oExtendcode As String
        Public oGiwang As String
        Public oGonghyu As String
        Public oGsChk As String
        Public oGu As String
        ''' <summary>
        ''' An Integer, unlike the Double Haesu it pairs with.
        ''' </summary>
        Public oHaesu As Integer
        Public ohCode As String
        Public oHyul1 As String
        Public oHyul2 As String
        Public oHyul3 As String
        Public oIlto As Double
        Public oJinchal As String
        Public omCode As String
        Public onlyMedicalJumsu As String
        Public oNotPulv As String
        Public OrderChongto As Integer
        Public OrderDay As String
        Public orderNumber As String
        Public originIlto As Double
        Public oSeCode As String
        Public oSend As String
        Public oSimya As String
        Public oStat As String
        Public overChongto As Integer
        Public overNot As String
        Public oWecode As String
        Public oYongbup As String
        Public pGu As String
        Public puCert As String
        Public puDate As String
        Public puUser As String
        Public restIlto As Double
        Public rIlto As Double
        Public safeSupervision As String
        ''' <summary>
        ''' String array; Initialize allocates ten slots at indices 0 to 9, all Nothing rather than
        ''' "".
        ''' </summary>
        Public Sanjung() As String
        Public satChk As String
        Public Saup As String
        Public seCode As String
        Public Send As String
        Public Simya As String
        Public smChk As String
        Public Sungbun As String
        Public Sutakgu As String
        Public SutakKiho As String
        Public Symd As String
        Public Tejang As Double
        Public tejangExist As Boolean
        Public TewonYak As String
        Public tKumak1 As Double
        Public tKumak2 As Double
        Public upCert As String
        Public upUser As String
        Public Username As String
        Public weChk As String
        Public Wecode As String
        Public Weibgu As String
        Public xrayChk As String
        Public Yakgu As String
        Public ybChasu As String
        Public yCode As String
        Public ycodeChk As String
        Public Yewe As String
        Public Ymd As String
        Public Yongbup As String
        Public Yoyangno As String
        Public ysCode As String
        Public ysGu As String
        Public Yuhyung As String
        Public 외래산정특례협진구분 As String
        ''' <summary>
        ''' Resets the order row for reuse, giving cgR and Sanjung fresh arrays, so earlier copies
        ''' of the record keep their old arrays. It does not touch obj.
        ''' </summary>
        Public Sub Initialize()
            actCert = ""
            actDate = ""
            actUser = ""
            AddPct = 0
            Age = ""
            AgeDanwi = ""
            Amp = ""
            Auto = 0
            autoSuga = False
            baseDanga = 0
            Basis = ""
            bCode = ""
            bedDay = ""
            bedGubun = ""
            bedIndex = ""
            bedReason = ""
            bedReasonText = ""
            bedYmd = ""
            Bigup = ""
            bIlto = 0
            Bohoon = ""
            bonIndex = 0
            bonKumak = 0
            bonPercent = 0
            Bs = ""
            ' Builds a new one-element array. A copy of this record made earlier still points at
            ' the old cgR, so changes made through one copy's cgR after this do not show in the
            ' other.
            ReDim cgR(0)
            Chamgo = ""
            Changed = ""
            ChangeOrder = ""
            Changeymd = ""
            Chart = ""
            Chim = ""
            Chongto = 0
            chungKumak = 0
            covMedType = ""
            Danga = 0
            dayCnt = 0
            Dc = ""
            dcCert = ""
            dcDate = ""
            dCode = ""
            dcUser = ""
            Dd = ""
            dIlto = 0
            docCert = ""
            docDate = ""
            docKind = ""
            docMeonheo = ""
            docUser = ""
            dpCode = ""
            dpGubun = ""
            drgAddCode = ""
            drgAddCodeName = ""
            drgAddIbwonKumak = 0
            drgAddSuga = ""
            drgBaseIbwonKumak = 0
            drgDanga = 0
            drgGubun = ""
            drgIndex = ""
            drgKumak = 0
            drgNotItem = ""
            drgPCA = ""
            drgPer = 0
            Dup = 0
            Dur = ""
            durNumber = ""
            Etc1 = ""
            Etc10 = ""
            Etc11 = ""
            Etc12 = ""
            Etc13 = ""
            Etc14 = ""
            Etc15 = ""
            Etc16 = ""
            Etc17 = ""
            Etc18 = ""
            Etc19 = ""
            Etc2 = ""
            Etc20 = ""
            Etc21 = ""
            Etc22 = ""
            Etc23 = ""
            Etc24 = ""
            Etc25 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            exCheck = ""
            Extendcode = ""
            Eymd = ""
            Gasan = ""
            gasanKumak = 0
            ghChk = ""
            Giwang = ""
            Gongsang = ""
            gsChk = ""
            Gu = ""
            Gumsaymd = ""
            Gyobu = 0
            Haesu = 0
            Hanbang = ""
            hCode = ""
            hemoNot = ""
            Htoyak = 0
            Hyul1 = ""
            Hyul2 = ""
            Hyul3 = ""
            Ilto = 0
            inCert = ""
            infectSupervision = ""
            inJinchal = ""
            isCorona = False
            isInspect = False
            isTrust = False
            jCode = ""
            Jinchal = ""
            Jkymd = ""
            jrAuto = 0
            jumDanga = 0
            Jumsu = 0
            Junyong = ""
            JunyongMyung = ""
            Jy1 = ""
            Jy10 = ""
            Jy14 = ""
            Jy15 = ""
            Jy16 = 0
            Jy17 = 0
            Jy18 = 0
            Jy19 = 0
            Jy2 = ""
            Jy20 = ""
            Jy21 = ""
            Jy22 = ""
            Jy23 = 0
            Jy24 = 0
            Jy25 = ""
            Jy26 = ""
            Jy27 = ""
            Jy28 = ""
            Jy29 = ""
            Jy30 = ""
            Jy31 = ""
            Jy32 = ""
            Jy34 = ""
            Jy35 = ""
            Jy36 = ""
            Jy37 = ""
            Jy38 = ""
            Jy39 = 0
            Jy40 = ""
            Jy6 = ""
            Jy7 = ""
            Jy9 = ""
            jyEtc1 = ""
            jyEtc3 = ""
            jyEtc4 = ""
            jyEtc5 = ""
            Key = ""
            Kind = ""
            Kumak = 0
            Kumak1 = 0
            Kumak10 = 0
            Kumak2 = 0
            Kumak3 = 0
            Kumak4 = 0
            Kumak5 = 0
            Kumak6 = 0
            Kumak7 = 0
            Kumak8 = 0
            Kumak9 = 0
            Kwamok = ""
            lIlto = 0
            maChk = ""
            maxIlto = 0
            mcAuto = 0
            mCode = ""
            mediSymd = ""
            mIlto = 0
            MinusPct = 0
            Myung = ""
            naiChk = ""
            Neuro = ""
            noinChk = ""
            notActing = ""
            notAmount = ""
            NotJumsu = ""
            NotLDRG = ""
            notPayAdd = ""
            NotPulv = ""
            notWDrg = ""
            npNot = ""
            oAuto = 0
            oBasis = ""
            oChamgo = ""
            oChim = ""
            oChongto = 0
            odpCode = ""
            odpGubun = ""
            oExtendcode = ""
            oGiwang = ""
            oGonghyu = ""
            oGsChk = ""
            oGu = ""
            oHaesu = 0
            ohCode = ""
            oHyul1 = ""
            oHyul2 = ""
            oHyul3 = ""
            oIlto = 0
            oJinchal = ""
            omCode = ""
            onlyMedicalJumsu = ""
            oNotPulv = ""
            OrderChongto = 0
            OrderDay = ""
            orderNumber = ""
            originIlto = 0
            oSeCode = ""
            oSend = ""
            oSimya = ""
            oStat = ""
            overChongto = 0
            overNot = ""
            oWecode = ""
            oYongbup = ""
            pGu = ""
            puCert = ""
            puDate = ""
            puUser = ""
            restIlto = 0
            rIlto = 0
            safeSupervision = ""
            ' Ten empty slots (0 to 9). An index of 10 or more throws IndexOutOfRangeException
            ' unless the array is enlarged with ReDim Preserve.
            ReDim Sanjung(9)
            satChk = ""
            Saup = ""
            seCode = ""
            Send = ""
            Simya = ""
            smChk = ""
            Sungbun = ""
            Sutakgu = ""
            SutakKiho = ""
            Symd = ""
            Tejang = 0
            tejangExist = False
            TewonYak = ""
            tKumak1 = 0
            tKumak2 = 0
            upCert = ""
            upUser = ""
            Username = ""
            weChk = ""
            Wecode = ""
            Weibgu = ""
            xrayChk = ""
            Yakgu = ""
            ybChasu = ""
            yCode = ""
            ycodeChk = ""
            Yewe = ""
            Ymd = ""
            Yongbup = ""
            Yoyangno = ""
            ysCode = ""
            ysGu = ""
            Yuhyung = ""
            외래산정특례협진구분 = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Chongto, Gigan, Gyobu and jojeHaesu are Integers, jrAuto is a Double and the rest are
    ''' strings. skbStructure has the same fields minus Dd and jojeHaesu, plus Dept and inUser.
    ''' </summary>
    Public Structure kbRecord
        Public Chart As String
        Public Chongto As Integer
        Public Dd As String
        Public Etc1 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Gigan As Integer
        Public Gyobu As Integer
        Public inDate As String
        Public Jinchal As String
        Public jojeHaesu As Integer
        Public jrAuto As Double
        Public Saup As String
        Public Weibgu As String
        Public Ymd As String
        Public Yuhyung As String
        Public Sub Initialize()
            Chart = ""
            Chongto = 0
            Dd = ""
            Etc1 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Gigan = 0
            Gyobu = 0
            inDate = ""
            Jinchal = ""
            jojeHaesu = 0
            jrAuto = 0
            Saup = ""
            Weibgu = ""
            Ymd = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Returned by kibonRead in the example and kept as calculateDateRecord.kbysR. It holds four
    ''' Double unit values (bjumDanga, jumDanga, yjumDanga, zjumDanga) and two Double arrays, KiYs
    ''' and YsKi, that Initialize sizes.
    ''' </summary>
    Public Structure kibonRecord
        Public bjumDanga As Double
        Public jumDanga As Double
        ''' <summary>
        ''' Unset (Nothing) until Initialize runs; indexing it before then throws
        ''' NullReferenceException.
        ''' </summary>
        Public KiYs() As Double
        Public yjumDanga As Double
        Public YsKi() As Double
        Public zjumDanga As Double
        ''' <summary>
        ''' Allocates new arrays each time. A copy made earlier keeps the old arrays, while copies
        ''' made afterwards share these.
        ''' </summary>
        Public Sub Initialize()
            bjumDanga = 0
            jumDanga = 0
            ' KiYs and YsKi each get 301 Doubles at indices 0 to 300, all 0. Index 300 is the
            ' highest valid one, and 301 throws IndexOutOfRangeException.
            ReDim KiYs(300)
            yjumDanga = 0
            ReDim YsKi(300)
            zjumDanga = 0
        End Sub
    End Structure

    ''' <summary>
    ''' Used for both calculateDateRecord.careR and msg4R. Many fields appear twice, plain and with
    ''' an adm prefix (bonKumak and admbonKumak, dmdRest and admdmdRest, pregYn and admpregYn,
    ''' inGubun and adminGubun), and there are further can- and m2-prefixed sets. totalRecord has
    ''' admbonKumak, admdmdKumak, admSpecialcode, dmdKumak, dmdRest and the preg fields under the
    ''' same names and types.
    ''' </summary>
    Public Structure message4Record
        Public admbonGubun As String
        Public admbonKumak As Double
        Public admchungKumak As Double
        Public admDate As String
        Public admdisNumber As String
        Public admdmdKumak As Double
        Public admdmdRest As Double
        Public admGyobu As String
        Public admGyobuYN As String
        Public admIlsu As Integer
        Public adminGubun As String
        Public admNumber As String
        Public admpregBigup As Double
        Public admpregKumak As Double
        Public admpregRest As Double
        Public admpregYn As String
        Public admProgram As String
        Public admrequestYn As String
        Public admskCode As String
        Public admSpecialcode As String
        Public admToyakIlsu As Integer
        Public admType As String
        Public Auto As Double
        Public Baby As String
        Public bonGubun As String
        Public bonKumak As Double
        Public canclientInfo As String
        Public canclientJumin As String
        Public canDate As String
        Public candmdRest As Double
        Public canpregRest As Double
        Public canType As String
        Public Chart As String
        Public chungKumak As Double
        Public clientInfo As String
        Public clientJumin As String
        Public disNumber As String
        Public dmdKumak As Double
        Public dmdRest As Double
        Public Etc1 As String
        Public Etc10 As String
        Public Etc11 As String
        Public Etc12 As String
        Public Etc13 As String
        Public Etc14 As String
        Public Etc15 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public Gubun As String
        Public Gyobu As String
        Public GyobuYN As String
        Public Ilsu As Integer
        Public inGubun As String
        Public Jinchal As String
        Public Jongbl As String
        Public Jumin As String
        Public Kwamok As String
        Public m2dmdRest As Double
        Public m2pregRest As Double
        Public m2pregYn As String
        Public m2requestYn As String
        Public m2Resymd As String
        Public m2Specialcode As String
        Public m2yKiho1 As String
        Public m2yKiho2 As String
        Public m2yKiho3 As String
        Public m2yKiho4 As String
        Public m2yMyung1 As String
        Public m2yMyung2 As String
        Public m2yMyung3 As String
        Public m2yMyung4 As String
        Public motherJumin As String
        Public outKiho As String
        Public pregBigup As Double
        Public pregKumak As Double
        Public pregRest As Double
        Public pregYn As String
        Public requestYn As String
        Public Saup As String
        Public sendDate As String
        Public skCode As String
        Public SpecialCode As String
        Public Suname As String
        Public toyakIlsu As Integer
        Public Weibgu As String
        Public Ymd As String
        Public Yoyangkiho As String
        Public Yuhyung As String
        Public Sub Initialize()
            admbonGubun = ""
            admbonKumak = 0
            admchungKumak = 0
            admDate = ""
            admdisNumber = ""
            admdmdKumak = 0
            admdmdRest = 0
            admGyobu = ""
            admGyobuYN = ""
            admIlsu = 0
            adminGubun = ""
            admNumber = ""
            admpregBigup = 0
            admpregKumak = 0
            admpregRest = 0
            admpregYn = ""
            admProgram = ""
            admrequestYn = ""
            admskCode = ""
            admSpecialcode = ""
            admToyakIlsu = 0
            admType = ""
            Auto = 0
            Baby = ""
            bonGubun = ""
            bonKumak = 0
            canclientInfo = ""
            canclientJumin = ""
            canDate = ""
            candmdRest = 0
            canpregRest = 0
            canType = ""
            Chart = ""
            chungKumak = 0
            clientInfo = ""
            clientJumin = ""
            disNumber = ""
            dmdKumak = 0
            dmdRest = 0
            Etc1 = ""
            Etc10 = ""
            Etc11 = ""
            Etc12 = ""
            Etc13 = ""
            Etc14 = ""
            Etc15 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            Gubun = ""
            Gyobu = ""
            GyobuYN = ""
            Ilsu = 0
            inGubun = ""
            Jinchal = ""
            Jongbl = ""
            Jumin = ""
            Kwamok = ""
            m2dmdRest = 0
            m2pregRest = 0
            m2pregYn = ""
            m2requestYn = ""
            m2Resymd = ""
            m2Specialcode = ""
            m2yKiho1 = ""
            m2yKiho2 = ""
            m2yKiho3 = ""
            m2yKiho4 = ""
            m2yMyung1 = ""
            m2yMyung2 = ""
            m2yMyung3 = ""
            m2yMyung4 = ""
            motherJumin = ""
            outKiho = ""
            pregBigup = 0
            pregKumak = 0
            pregRest = 0
            pregYn = ""
            requestYn = ""
            Saup = ""
            sendDate = ""
            skCode = ""
            SpecialCode = ""
            Suname = ""
            toyakIlsu = 0
            Weibgu = ""
            Ymd = ""
            Yoyangkiho = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Gathers what a review calculation works on: the subject (rvslS), a header record (rvilS), an
    ''' array of rvDetailStructure in rvdS, the patient records itR, swR and wjR, DataSets in cdsR
    ''' and three day counts. Initialize prepares each nested record, but the detail entries are
    ''' left bare.
    ''' </summary>
    Public Structure rvCalculateStructure
        Public cdsR As calculateDataSetRecord
        Public itR As ittRecord
        Public jinryoIlsu As Integer
        Public mediIlsu As Integer
        ''' <summary>
        ''' Here rvdS is an array of rvDetailStructure; inside rvDetailStructure the same name rvdS
        ''' holds rvDisStructure rows.
        ''' </summary>
        Public rvdS() As rvDetailStructure
        Public rvilS As rvInListStructure
        Public rvslS As rvSubjectListStructure
        Public suJungji As String
        Public swR As swRecord
        Public toyakIlsu As Integer
        Public wjR As wjtRecord
        Public Sub Initialize()
            cdsR.Initialize()
            itR.Initialize()
            jinryoIlsu = 0
            mediIlsu = 0
            ' Creates one rvDetailStructure element whose rvlS and five arrays are unset, since
            ' rvDetailStructure has no Initialize; its arrays must be allocated before indexing.
            ReDim rvdS(0)
            rvilS.Initialize()
            rvslS.Initialize()
            suJungji = ""
            swR.Initialize()
            toyakIlsu = 0
            wjR.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Groups one list row, rvlS, with its rvDisStructure, rvPrStructure, rvRefStructure and
    ''' rvTrStructure arrays. It has no Initialize, so New or ReDim leaves all four arrays Nothing
    ''' and every string of rvlS Nothing.
    ''' </summary>
    Public Structure rvDetailStructure
        ''' <summary>
        ''' Array of rvDisStructure, despite sharing its name with rvCalculateStructure's array of
        ''' rvDetailStructure.
        ''' </summary>
        Public rvdS() As rvDisStructure
        Public rvlS As rvListStructure
        Public rvpS() As rvPrStructure
        Public rvrS() As rvRefStructure
        Public rvtS() As rvTrStructure
    End Structure

    ''' <summary>
    ''' Auto and rlAuto are Doubles, Seq is an Integer and the rest are strings. The example's rvdis
    ''' listing selects rows by rd_dc &lt; '1'; a Dc left at "" by Initialize compares below '1' as
    ''' text.
    ''' </summary>
    Public Structure rvDisStructure
        Public Auto As Double
        Public Chart As String
        Public Dc As String
        Public dcDate As String
        Public dcUser As String
        Public Dept As String
        Public docKind As String
        Public docMeonheo As String
        Public doLoad As String
        Public drgGubun As String
        Public engName As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public ibLoad As String
        Public Imperfect As String
        Public inDate As String
        Public inUser As String
        Public Jinchal As String
        Public Jungji As String
        Public korName As String
        Public Kwamok As String
        Public Mansung As String
        Public notMain As String
        Public Part As String
        Public Result As String
        Public rlAuto As Double
        Public rvIndex As String
        Public Sanghae As String
        Public Saup As String
        Public Seq As Integer
        Public skCode As String
        Public skDRG As String
        Public skGubun As String
        Public skSex As String
        Public SpecialCode As String
        Public Symd As String
        Public upDate As String
        Public upUser As String
        Public Weibgu As String
        Public Ymd As String
        Public Yuhyung As String
        Public Sub Initialize()
            Auto = 0
            Chart = ""
            Dc = ""
            dcDate = ""
            dcUser = ""
            Dept = ""
            docKind = ""
            docMeonheo = ""
            doLoad = ""
            drgGubun = ""
            engName = ""
            Etc1 = ""
            Etc10 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            ibLoad = ""
            Imperfect = ""
            inDate = ""
            inUser = ""
            Jinchal = ""
            Jungji = ""
            korName = ""
            Kwamok = ""
            Mansung = ""
            notMain = ""
            Part = ""
            Result = ""
            rlAuto = 0
            rvIndex = ""
            Sanghae = ""
            Saup = ""
            Seq = 0
            skCode = ""
            skDRG = ""
            skGubun = ""
            skSex = ""
            SpecialCode = ""
            Symd = ""
            upDate = ""
            upUser = ""
            Weibgu = ""
            Ymd = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Admission header: Auto, Icuilsu, prevKumak, sangKumak, toyakIlsu and wDrgIlsu are Doubles;
    ''' Ibwonilsu, Isoilsu, ldrgIlsu and prevIlsu are Integers. Those day counts have the same names
    ''' and types as in ittRecord, so they can be assigned across directly.
    ''' </summary>
    Public Structure rvInListStructure
        Public acceptNO As String
        Public Auto As Double
        Public birthDay As String
        Public bsCode As String
        Public Chart As String
        Public Chojae As String
        Public Dc As String
        Public dcDate As String
        Public dcUser As String
        Public Dept As String
        Public doLoad As String
        Public dpCode As String
        Public Endymd As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public FIbymd As String
        Public fwIbymd As String
        Public Gongsang As String
        Public Gubun As String
        Public highRisk As String
        Public ibGubun As String
        Public ibIndex As String
        Public ibIndex2 As String
        Public ibLoad As String
        Public Ibtime As String
        Public Ibwonilsu As Integer
        Public Ibymd As String
        Public IbYuhyung As String
        Public Icuilsu As Double
        Public inDate As String
        Public inUser As String
        Public Isoilsu As Integer
        Public Jabo As String
        Public jaboKiho As String
        Public Jinchal As String
        Public Jongbl As String
        Public Jungno As String
        Public lDrg As String
        Public ldrgIlsu As Integer
        Public ldrgIndex As String
        Public prevIlsu As Integer
        Public prevKumak As Double
        Public Restrict As String
        Public Result As String
        Public sangKumak As Double
        Public Saup As String
        Public SaupKiho As String
        Public saupMyung As String
        Public Sex As String
        Public sisulKiho As String
        Public sjGubun As String
        Public sjHuhyu As String
        Public sjTending As String
        Public spyGubun As String
        Public spyIng As String
        Public Startymd As String
        Public Suname As String
        Public teGubun As String
        Public Tetime As String
        Public Teymd As String
        Public teYuhyuhg As String
        Public toyakIlsu As Double
        Public upDate As String
        Public upUser As String
        Public vCode As String
        Public vouchNO As String
        Public wDrgIlsu As Double
        Public wIbymd As String
        Public wYKiho As String
        Public Yuhyung As String
        Public Sub Initialize()
            acceptNO = ""
            Auto = 0
            birthDay = ""
            bsCode = ""
            Chart = ""
            Chojae = ""
            Dc = ""
            dcDate = ""
            dcUser = ""
            Dept = ""
            doLoad = ""
            dpCode = ""
            Endymd = ""
            Etc1 = ""
            Etc10 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            FIbymd = ""
            fwIbymd = ""
            Gongsang = ""
            Gubun = ""
            highRisk = ""
            ibGubun = ""
            ibIndex = ""
            ibIndex2 = ""
            ibLoad = ""
            Ibtime = ""
            Ibwonilsu = 0
            Ibymd = ""
            IbYuhyung = ""
            Icuilsu = 0
            inDate = ""
            inUser = ""
            Isoilsu = 0
            Jabo = ""
            jaboKiho = ""
            Jinchal = ""
            Jongbl = ""
            Jungno = ""
            lDrg = ""
            ldrgIlsu = 0
            ldrgIndex = ""
            prevIlsu = 0
            prevKumak = 0
            Restrict = ""
            Result = ""
            sangKumak = 0
            Saup = ""
            SaupKiho = ""
            saupMyung = ""
            Sex = ""
            sisulKiho = ""
            sjGubun = ""
            sjHuhyu = ""
            sjTending = ""
            spyGubun = ""
            spyIng = ""
            Startymd = ""
            Suname = ""
            teGubun = ""
            Tetime = ""
            Teymd = ""
            teYuhyuhg = ""
            toyakIlsu = 0
            upDate = ""
            upUser = ""
            vCode = ""
            vouchNO = ""
            wDrgIlsu = 0
            wIbymd = ""
            wYKiho = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' List row of strings with two Doubles, Auto and rilAuto. Hanbang is a string here, while
    ''' rvSubjectListStructure holds it as a Boolean. The example turns the Boolean into "Y" or ""
    ''' when it queries rl_hanbang.
    ''' </summary>
    Public Structure rvListStructure
        Public acceptNO As String
        Public ackGubun As String
        Public Auto As Double
        Public birthDay As String
        Public bohunGubun As String
        Public bohunNO As String
        Public bsCode As String
        Public Chart As String
        Public Chojae As String
        Public Dc As String
        Public dcDate As String
        Public dcUser As String
        Public Dept As String
        Public docKind As String
        Public docMeonheo As String
        Public Endymd As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public examIndex As String
        Public FIbymd As String
        Public Gongsang As String
        ''' <summary>
        ''' A string, unlike the Boolean Hanbang of rvSubjectListStructure and swRecord; True there
        ''' corresponds to "Y" in the example's query.
        ''' </summary>
        Public Hanbang As String
        Public Ibymd As String
        Public inDate As String
        Public inJinchal As String
        Public inUser As String
        Public itJinchal As String
        Public Jabo As String
        Public jaboKiho As String
        Public Jinchal As String
        Public Jongbl As String
        Public Jumin As String
        Public Jungno As String
        Public Jy As String
        Public Piboname As String
        Public Pregnant As String
        Public rilAuto As Double
        Public rvIndex As String
        Public Saup As String
        Public SaupKiho As String
        Public saupMyung As String
        Public Sex As String
        Public sisulKiho As String
        Public sjGubun As String
        Public sjHuhyu As String
        Public sjTending As String
        Public Startymd As String
        Public Suname As String
        Public Teymd As String
        ''' <summary>
        ''' Inside rvListStructure, Time resolves to this field, so Initialize clears the field
        ''' only.
        ''' </summary>
        Public Time As String
        Public upDate As String
        Public upUser As String
        Public vouchNO As String
        Public Week As String
        Public Weibgu As String
        Public Yewe As String
        Public Ymd As String
        Public Yuhyung As String
        Public Sub Initialize()
            acceptNO = ""
            ackGubun = ""
            Auto = 0
            birthDay = ""
            bohunGubun = ""
            bohunNO = ""
            bsCode = ""
            Chart = ""
            Chojae = ""
            Dc = ""
            dcDate = ""
            dcUser = ""
            Dept = ""
            docKind = ""
            docMeonheo = ""
            Endymd = ""
            Etc1 = ""
            Etc10 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            examIndex = ""
            FIbymd = ""
            Gongsang = ""
            Hanbang = ""
            Ibymd = ""
            inDate = ""
            inJinchal = ""
            inUser = ""
            itJinchal = ""
            Jabo = ""
            jaboKiho = ""
            Jinchal = ""
            Jongbl = ""
            Jumin = ""
            Jungno = ""
            Jy = ""
            Piboname = ""
            Pregnant = ""
            rilAuto = 0
            rvIndex = ""
            Saup = ""
            SaupKiho = ""
            saupMyung = ""
            Sex = ""
            sisulKiho = ""
            sjGubun = ""
            sjHuhyu = ""
            sjTending = ""
            Startymd = ""
            Suname = ""
            Teymd = ""
            Time = ""
            upDate = ""
            upUser = ""
            vouchNO = ""
            Week = ""
            Weibgu = ""
            Yewe = ""
            Ymd = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Chongto, Days, Gigan, Gyobu, jojeHaesu and Seq are Integers; Haesu, Htoyak and Ilto are
    ''' Doubles. Chongto, Gigan, Gyobu and jojeHaesu match kbRecord's Integer fields of the same
    ''' names.
    ''' </summary>
    Public Structure rvPrStructure
        Public Auto As Double
        Public bonGubun As String
        Public Chart As String
        Public Chongto As Integer
        Public Days As Integer
        Public Dc As String
        Public dcDate As String
        Public dcUser As String
        Public Dept As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public Gigan As Integer
        Public Gu As String
        Public Gyobu As Integer
        Public Haesu As Double
        Public Htoyak As Double
        Public Ilto As Double
        Public inDate As String
        Public inUser As String
        Public Jinchal As String
        Public jojeHaesu As Integer
        Public rlAuto As Double
        Public rvIndex As String
        Public Saup As String
        Public Seq As Integer
        Public upDate As String
        Public upUser As String
        Public Weibgu As String
        Public Yakgu As String
        Public yCode As String
        Public Ymd As String
        Public Yongbup As String
        Public yongbupName As String
        Public ysCode As String
        Public ysMyung As String
        Public Yuhyung As String
        Public Sub Initialize()
            Auto = 0
            bonGubun = ""
            Chart = ""
            Chongto = 0
            Days = 0
            Dc = ""
            dcDate = ""
            dcUser = ""
            Dept = ""
            Etc1 = ""
            Etc10 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            Gigan = 0
            Gu = ""
            Gyobu = 0
            Haesu = 0
            Htoyak = 0
            Ilto = 0
            inDate = ""
            inUser = ""
            Jinchal = ""
            jojeHaesu = 0
            rlAuto = 0
            rvIndex = ""
            Saup = ""
            Seq = 0
            upDate = ""
            upUser = ""
            Weibgu = ""
            Yakgu = ""
            yCode = ""
            Ymd = ""
            Yongbup = ""
            yongbupName = ""
            ysCode = ""
            ysMyung = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Gyobu is a string here, as in chamgoRecord, while jrRecord holds it as a Double and jyRecord
    ''' as an Integer. Seq and ysSeq are Integers, and Auto and rlAuto are Doubles.
    ''' </summary>
    Public Structure rvRefStructure
        Public Auto As Double
        Public Chamgo As String
        Public Chart As String
        Public Dc As String
        Public dcDate As String
        Public dcUser As String
        Public Dept As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        ''' <summary>
        ''' Stored as text; converting it to jyRecord's Integer Gyobu with CInt fails on the "" that
        ''' Initialize leaves.
        ''' </summary>
        Public Gyobu As String
        Public inDate As String
        Public inUser As String
        Public Jinchal As String
        Public rlAuto As Double
        Public rvIndex As String
        Public Saup As String
        Public Seq As Integer
        Public spCode As String
        Public spGubun As String
        Public upDate As String
        Public upUser As String
        Public Weibgu As String
        Public Ymd As String
        Public ysCode As String
        Public ysMyung As String
        Public ysSeq As Integer
        Public Yuhyung As String
        Public Sub Initialize()
            Auto = 0
            Chamgo = ""
            Chart = ""
            Dc = ""
            dcDate = ""
            dcUser = ""
            Dept = ""
            Etc1 = ""
            Etc10 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            Gyobu = ""
            inDate = ""
            inUser = ""
            Jinchal = ""
            rlAuto = 0
            rvIndex = ""
            Saup = ""
            Seq = 0
            spCode = ""
            spGubun = ""
            upDate = ""
            upUser = ""
            Weibgu = ""
            Ymd = ""
            ysCode = ""
            ysMyung = ""
            ysSeq = 0
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' The subject that the example passes to jinryoCalculateStart. Its fields are set from
    ''' command-line Name=Value pairs by Settings.SetField, matched by field name without regard to
    ''' case and converted with Convert.ChangeType. After the call, Chart, Weibgu, Hanbang, Symd and
    ''' Eymd become parameters of the queries that list the review rows.
    ''' </summary>
    Public Structure rvSubjectListStructure
        Public bohunGubun As String
        Public Chart As String
        ''' <summary>
        ''' Text converts with Convert.ChangeType, so "chAuto=1234" gives 1234.0 and a non-number
        ''' throws FormatException before the library is called.
        ''' </summary>
        Public chAuto As Double
        ''' <summary>
        ''' The example takes its first four characters as the last year of rvtr tables to list; it
        ''' must start with a four-digit year, and the "" left by Initialize makes CInt throw.
        ''' </summary>
        Public Eymd As String
        Public Gongsang As String
        ''' <summary>
        ''' From text, Convert.ChangeType accepts "True" or "False" in any case, but "Y" throws
        ''' FormatException. In the review query the example sends True as "Y" and False as "".
        ''' </summary>
        Public Hanbang As Boolean
        Public hyGubun As String
        Public Ibymd As String
        Public itAuto As Double
        Public itSanghae As String
        Public Jinchal As String
        Public Kwamok As String
        Public ldrgCode As String
        Public Saup As String
        ''' <summary>
        ''' The first four characters give the first year of rvtr tables. For Symd 20230315 and Eymd
        ''' 20240110 the example lists rvtr2023 and then rvtr2024; if Symd's year is later than
        ''' Eymd's, no rvtr table is listed.
        ''' </summary>
        Public Symd As String
        ''' <summary>
        ''' A nested structure, not a text value, so it cannot be set from a Name=Value argument:
        ''' Convert.ChangeType from a string to userRecord throws InvalidCastException.
        ''' </summary>
        Public usrR As userRecord
        Public vCode As String
        Public Weibgu As String
        Public Yuhyung As String
        ''' <summary>
        ''' The example calls this before applying the arguments, so fields that no argument names
        ''' are "", 0 or False rather than Nothing, and usrR.ID is "".
        ''' </summary>
        Public Sub Initialize()
            bohunGubun = ""
            Chart = ""
            chAuto = 0
            Eymd = ""
            Gongsang = ""
            Hanbang = False
            hyGubun = ""
            Ibymd = ""
            itAuto = 0
            itSanghae = ""
            Jinchal = ""
            Kwamok = ""
            ldrgCode = ""
            Saup = ""
            Symd = ""
            usrR.Initialize()
            vCode = ""
            Weibgu = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Auto, rlAuto and the amount fields are Doubles; Chongto, odrSeq and Seq are Integers.
    ''' autoSuga is a string here but a Boolean in jyRecord and treatmentRecord, and Tejang and
    ''' originIlto are Doubles as in treatmentRecord.
    ''' </summary>
    Public Structure rvTrStructure
        Public allKumak As Double
        Public Amp As String
        Public Auto As Double
        ''' <summary>
        ''' Text here; moving it to the Boolean autoSuga elsewhere needs a conversion, and CBool
        ''' fails on "".
        ''' </summary>
        Public autoSuga As String
        Public bigupKumak As Double
        Public bonKumak As Double
        Public Chamgo As String
        Public changeDate As String
        Public Chart As String
        Public Chongto As Integer
        Public chungKumak As Double
        Public Danga As Double
        Public Dc As String
        Public dcDate As String
        Public dcUser As String
        Public Dept As String
        Public docKind As String
        Public docMeonheo As String
        Public dpCode As String
        Public dpGubun As String
        Public dpYoyangkiho As String
        Public ehCode As String
        Public emCode As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public Extend As String
        Public Gasan As String
        Public gasanDanga As Double
        Public Gu As String
        Public Haesu As Double
        Public hCode As String
        Public Htoyak As Double
        Public Ilto As Double
        Public inDate As String
        Public inJinchal As String
        Public inUser As String
        Public Jinchal As String
        Public Jkymd As String
        Public Jumsu As Double
        Public jumsuPerDanga As Double
        Public Junyong As String
        Public Kumak As Double
        Public Kumak1 As Double
        Public Kumak2 As Double
        Public mCode As String
        Public notDrg As String
        Public NotJumsu As String
        Public NotLDRG As String
        Public notTusuk As String
        Public notWDrg As String
        Public odrSeq As Integer
        Public ohCode As String
        Public omCode As String
        Public originIlto As Double
        Public restIlto As Double
        Public rlAuto As Double
        Public rvIndex As String
        Public Saup As String
        Public selectKumak As Double
        Public Seq As Integer
        Public shCode As String
        Public smCode As String
        Public Sungbun As String
        Public Tejang As Double
        Public upDate As String
        Public upUser As String
        Public Wecode As String
        Public Weibgu As String
        Public Yakgu As String
        Public yCode As String
        Public Ymd As String
        Public Yongbup As String
        Public yongbupName As String
        Public ysCode As String
        Public ysMyung As String
        Public Yuhyung As String
        Public Sub Initialize()
            allKumak = 0
            Amp = ""
            Auto = 0
            autoSuga = ""
            bigupKumak = 0
            bonKumak = 0
            Chamgo = ""
            changeDate = ""
            Chart = ""
            Chongto = 0
            chungKumak = 0
            Danga = 0
            Dc = ""
            dcDate = ""
            dcUser = ""
            Dept = ""
            docKind = ""
            docMeonheo = ""
            dpCode = ""
            dpGubun = ""
            dpYoyangkiho = ""
            ehCode = ""
            emCode = ""
            Etc1 = ""
            Etc10 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            Extend = ""
            Gasan = ""
            gasanDanga = 0
            Gu = ""
            Haesu = 0
            hCode = ""
            Htoyak = 0
            Ilto = 0
            inDate = ""
            inJinchal = ""
            inUser = ""
            Jinchal = ""
            Jkymd = ""
            Jumsu = 0
            jumsuPerDanga = 0
            Junyong = ""
            Kumak = 0
            Kumak1 = 0
            Kumak2 = 0
            mCode = ""
            notDrg = ""
            NotJumsu = ""
            NotLDRG = ""
            notTusuk = ""
            notWDrg = ""
            odrSeq = 0
            ohCode = ""
            omCode = ""
            originIlto = 0
            restIlto = 0
            rlAuto = 0
            rvIndex = ""
            Saup = ""
            selectKumak = 0
            Seq = 0
            shCode = ""
            smCode = ""
            Sungbun = ""
            Tejang = 0
            upDate = ""
            upUser = ""
            Wecode = ""
            Weibgu = ""
            Yakgu = ""
            yCode = ""
            Ymd = ""
            Yongbup = ""
            yongbupName = ""
            ysCode = ""
            ysMyung = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' String record with Integer Dup and jyDup and Double jrAuto. It matches jcRecord except that
    ''' it has Dept and inUser instead of Dd and Username.
    ''' </summary>
    Public Structure sjcStructure
        Public Chamgo As String
        Public Chart As String
        Public chGubun As String
        Public Dept As String
        Public Dup As Integer
        Public Etc1 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public inDate As String
        Public inUser As String
        Public Jinchal As String
        Public jrAuto As Double
        Public jyDup As Integer
        Public Saup As String
        Public spCode As String
        Public spGubun As String
        Public Weibgu As String
        Public Ymd As String
        Public ysCode As String
        Public Yuhyung As String
        Public Sub Initialize()
            Chamgo = ""
            Chart = ""
            chGubun = ""
            Dept = ""
            Dup = 0
            Etc1 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            inDate = ""
            inUser = ""
            Jinchal = ""
            jrAuto = 0
            jyDup = 0
            Saup = ""
            spCode = ""
            spGubun = ""
            Weibgu = ""
            Ymd = ""
            ysCode = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Holds only Dept and has no Initialize, so a new instance has Dept set to Nothing.
    ''' </summary>
    Public Structure sjrStructure
        Public Dept As String
    End Structure

    ''' <summary>
    ''' Chongto, Gigan and Gyobu are Integers and jrAuto is a Double. It matches kbRecord except
    ''' that it has Dept and inUser instead of Dd and jojeHaesu.
    ''' </summary>
    Public Structure skbStructure
        Public Chart As String
        Public Chongto As Integer
        Public Dept As String
        Public Etc1 As String
        Public Etc2 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Gigan As Integer
        Public Gyobu As Integer
        Public inDate As String
        Public inUser As String
        Public Jinchal As String
        Public jrAuto As Double
        Public Saup As String
        Public Weibgu As String
        Public Ymd As String
        Public Yuhyung As String
        Public Sub Initialize()
            Chart = ""
            Chongto = 0
            Dept = ""
            Etc1 = ""
            Etc2 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Gigan = 0
            Gyobu = 0
            inDate = ""
            inUser = ""
            Jinchal = ""
            jrAuto = 0
            Saup = ""
            Weibgu = ""
            Ymd = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Totals record used as sntR in calculateDateRecord and accountCalculateRecord. It mixes
    ''' Double totals, a few strings (bonIndex, drgCode, Duty, Gonghyu, Gongsang, Jongbl, Night,
    ''' vCode, yType) and snTotalSubRecord groups whose names parallel those in
    ''' detailItemListRecord.
    ''' </summary>
    Public Structure snTotalRecord
        Public aChongKumak As Double
        Public addBigup As Double
        Public allChongKumak As Double
        Public allKumak As Double
        Public bBonKumak As Double
        Public bChongKumak As Double
        Public bChungKumak As Double
        Public belowKumak As snTotalSubRecord
        Public bhChongKumak As Double
        Public bigupKumak As Double
        Public Blood As snTotalSubRecord
        Public Bo As snTotalSubRecord
        Public boBonKumak As Double
        Public bonIndex As String
        Public bonKumak As Double
        Public certKumak As snTotalSubRecord
        Public chongKumak As Double
        Public chungKumak As Double
        Public CT As snTotalSubRecord
        Public DaebulKumak As Double
        Public Diet As snTotalSubRecord
        Public drgCode As String
        Public drgKumak As snTotalSubRecord
        Public drugMargin As Double
        Public Duty As String
        Public gasanKumak As snTotalSubRecord
        Public gasanYul As Double
        Public ghJiwonKumak As Double
        Public Gonghyu As String
        Public Gongsang As String
        Public hChupyak As snTotalSubRecord
        Public hMulri As snTotalSubRecord
        Public hSisul As snTotalSubRecord
        Public Ib As snTotalSubRecord
        Public Ib1 As snTotalSubRecord
        Public Ib2 As snTotalSubRecord
        Public Ihak As snTotalSubRecord
        Public Jaeryo As snTotalSubRecord
        Public jangKumak As Double
        Public Jin As snTotalSubRecord
        Public jiwonKumak As Double
        Public Jong As snTotalSubRecord
        Public Jongbl As String
        Public Jusa1 As snTotalSubRecord
        Public Jusa2 As snTotalSubRecord
        Public Kita As snTotalSubRecord
        Public Lab As snTotalSubRecord
        Public ldrgChongKum As snTotalSubRecord
        Public ldrgKumak As snTotalSubRecord
        Public Machi As snTotalSubRecord
        Public MRI As snTotalSubRecord
        Public Night As String
        Public npKumak As snTotalSubRecord
        Public pBChungKumak As Double
        Public pBonKumak As Double
        Public pChongKumak As Double
        Public pChungKumak As Double
        Public PET As snTotalSubRecord
        Public pregBigup As Double
        Public pregKumak As Double
        Public sangKumak As Double
        Public sBonKumak As Double
        Public sChong As Double
        Public Sono As snTotalSubRecord
        Public Susul As snTotalSubRecord
        Public Total As snTotalSubRecord
        Public Toyak1 As snTotalSubRecord
        Public Toyak2 As snTotalSubRecord
        Public vCode As String
        Public wdrgKumak As snTotalSubRecord
        Public Xray As snTotalSubRecord
        Public XrayChiryo As snTotalSubRecord
        Public yType As String
        ''' <summary>
        ''' Runs Initialize on each snTotalSubRecord group. Because those groups are nested
        ''' structures rather than references, each record owns its own copies and no group is
        ''' shared between records.
        ''' </summary>
        Public Sub Initialize()
            aChongKumak = 0
            addBigup = 0
            allChongKumak = 0
            allKumak = 0
            bBonKumak = 0
            bChongKumak = 0
            bChungKumak = 0
            belowKumak.Initialize()
            bhChongKumak = 0
            bigupKumak = 0
            Blood.Initialize()
            Bo.Initialize()
            boBonKumak = 0
            bonIndex = ""
            bonKumak = 0
            certKumak.Initialize()
            chongKumak = 0
            chungKumak = 0
            CT.Initialize()
            DaebulKumak = 0
            Diet.Initialize()
            drgCode = ""
            drgKumak.Initialize()
            drugMargin = 0
            Duty = ""
            gasanKumak.Initialize()
            gasanYul = 0
            ghJiwonKumak = 0
            Gonghyu = ""
            Gongsang = ""
            hChupyak.Initialize()
            hMulri.Initialize()
            hSisul.Initialize()
            Ib.Initialize()
            Ib1.Initialize()
            Ib2.Initialize()
            Ihak.Initialize()
            Jaeryo.Initialize()
            jangKumak = 0
            Jin.Initialize()
            jiwonKumak = 0
            Jong.Initialize()
            Jongbl = ""
            Jusa1.Initialize()
            Jusa2.Initialize()
            Kita.Initialize()
            Lab.Initialize()
            ldrgChongKum.Initialize()
            ldrgKumak.Initialize()
            Machi.Initialize()
            MRI.Initialize()
            Night = ""
            npKumak.Initialize()
            pBChungKumak = 0
            pBonKumak = 0
            pChongKumak = 0
            pChungKumak = 0
            PET.Initialize()
            pregBigup = 0
            pregKumak = 0
            sangKumak = 0
            sBonKumak = 0
            sChong = 0
            Sono.Initialize()
            Susul.Initialize()
            Total.Initialize()
            Toyak1.Initialize()
            Toyak2.Initialize()
            vCode = ""
            wdrgKumak.Initialize()
            Xray.Initialize()
            XrayChiryo.Initialize()
            yType = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Eight Double amounts (allKumak, bigupKumak, bonKumak, chongKumak, chungKumak, Kumak1,
    ''' Kumak2, selectKumak). It is the building block for the groups in snTotalRecord and
    ''' detailItemListRecord.
    ''' </summary>
    Public Structure snTotalSubRecord
        Public allKumak As Double
        Public bigupKumak As Double
        Public bonKumak As Double
        Public chongKumak As Double
        Public chungKumak As Double
        Public Kumak1 As Double
        Public Kumak2 As Double
        Public selectKumak As Double
        ''' <summary>
        ''' A new instance already has every field at 0, so this matters only when a group is reused
        ''' and its old sums must be cleared.
        ''' </summary>
        Public Sub Initialize()
            allKumak = 0
            bigupKumak = 0
            bonKumak = 0
            chongKumak = 0
            chungKumak = 0
            Kumak1 = 0
            Kumak2 = 0
            selectKumak = 0
        End Sub
    End Structure

    ''' <summary>
    ''' Flags and settings that PriceDay initializes once and passes to skReadFromTerm and
    ''' patientConditionCheck for each visit. Most fields are strings. Hanbang, isInspect,
    ''' notAddIlsu and roomException are Booleans, and Nai and otherStatus are Integers. The
    ''' Hangul-named fields are ordinary string fields.
    ''' </summary>
    Public Structure swRecord
        Public bsGubun As String
        Public bsType As String
        Public bsYewe As String
        Public Cherbang As String
        Public choronaSupport As String
        Public chronicTestWork As String
        Public coronaConfrontationTherapy As String
        Public coronaFoodAdd As String
        Public coronaHomeTheapyIndex As String
        Public coronaHomeTherapy As String
        Public coronaJangSisulVisit As String
        Public coronaOhterIndex As String
        Public coronaOneStopTherapy As String
        Public coronaPsySisulVisit As String
        Public coronaSisulTherapy As String
        Public coronaSisulVisit As String
        Public coronaTherapy As String
        Public coronaTherapyCenter As String
        Public fastAntigenTest As String
        Public Gajungyn As String
        Public Ghyn As String
        Public Gongsang As String
        ''' <summary>
        ''' A Boolean here, as in rvSubjectListStructure, but a string in wjRecord, rvListStructure,
        ''' jyRecord and treatmentRecord.
        ''' </summary>
        Public Hanbang As Boolean
        Public herbsTestWork As String
        Public highRiskPregnant As String
        Public Hyupjinyn As String
        Public isInspect As Boolean
        Public MachiJumin As String
        Public MachiName As String
        Public MachiNo As String
        Public mediRePrescribe As String
        Public Nai As Integer
        Public Noonyn As String
        Public notAddIlsu As Boolean
        Public Npyn As String
        Public opTestWork As String
        Public otherIndex As String
        Public otherStatus As Integer
        Public otherTherapy As String
        Public outConsult As String
        Public Outyn As String
        Public reInIndex As String
        Public resClinic As String
        Public roomException As Boolean
        Public Sahoiyn As String
        Public sisulOutCheck As String
        Public smartTestWork As String
        Public susulChk As String
        Public Sw1 As String
        Public Sw11 As String
        Public Sw12 As String
        Public Sw13 As String
        Public Sw15 As String
        Public Sw16 As String
        Public Sw18 As String
        Public Sw19 As String
        Public Sw2 As String
        Public Sw20 As String
        Public Sw21 As String
        Public Sw22 As String
        Public Sw23 As String
        Public Sw24 As String
        Public Sw25 As String
        Public Sw26 As String
        Public Sw27 As String
        Public Sw28 As String
        Public Sw29 As String
        Public Sw3 As String
        Public Sw30 As String
        Public Sw31 As String
        Public Sw32 As String
        Public Sw33 As String
        Public Sw34 As String
        Public Sw37 As String
        Public Sw38 As String
        Public Sw39 As String
        Public Sw4 As String
        Public Sw42 As String
        Public Sw43 As String
        Public Sw44 As String
        Public Sw45 As String
        Public Sw46 As String
        Public Sw47 As String
        Public Sw5 As String
        Public Sw51 As String
        Public Sw52 As String
        Public Sw57 As String
        Public Sw6 As String
        Public Sw7 As String
        Public Sw8 As String
        Public Sw9 As String
        Public testWorkStatus As String
        Public Tusukyn As String
        Public ug100 As String
        Public vCode As String
        Public voucherTestWork As String
        Public vsCode As String
        Public 보훈감면환자 As String
        Public 본인부담차등대상 As String
        Public 비대면진료시범사업 As String
        Public 상종구조전환진료의뢰 As String
        Public 상종구조전환회송관리 As String
        Public 외래산정특례협진여부 As String
        Public 일차의료만성질환 As String
        Public 일차의료만성질환시범사업 As String
        Public 일차의료방문진료시범사업 As String
        Public 일차의료방문진료특정대상자 As String
        Public 자립준비대상자 As String
        Public 장애인주치의 As String
        Public 장애인주치의검진바우처 As String
        Public 코로나19진단검사여부 As String
        Public 코로나19진단검사여부제외 As String
        ''' <summary>
        ''' In PriceDay this runs once before the visit loop, so the same swR goes to every visit of
        ''' the day, and anything a library call stores in it stays for the next row.
        ''' </summary>
        Public Sub Initialize()
            bsGubun = ""
            bsType = ""
            bsYewe = ""
            Cherbang = ""
            choronaSupport = ""
            chronicTestWork = ""
            coronaConfrontationTherapy = ""
            coronaFoodAdd = ""
            coronaHomeTheapyIndex = ""
            coronaHomeTherapy = ""
            coronaJangSisulVisit = ""
            coronaOhterIndex = ""
            coronaOneStopTherapy = ""
            coronaPsySisulVisit = ""
            coronaSisulTherapy = ""
            coronaSisulVisit = ""
            coronaTherapy = ""
            coronaTherapyCenter = ""
            fastAntigenTest = ""
            Gajungyn = ""
            Ghyn = ""
            Gongsang = ""
            Hanbang = False
            herbsTestWork = ""
            highRiskPregnant = ""
            Hyupjinyn = ""
            isInspect = False
            MachiJumin = ""
            MachiName = ""
            MachiNo = ""
            mediRePrescribe = ""
            Nai = 0
            Noonyn = ""
            notAddIlsu = False
            Npyn = ""
            opTestWork = ""
            otherIndex = ""
            otherStatus = 0
            otherTherapy = ""
            outConsult = ""
            Outyn = ""
            reInIndex = ""
            resClinic = ""
            roomException = False
            Sahoiyn = ""
            sisulOutCheck = ""
            smartTestWork = ""
            susulChk = ""
            Sw1 = ""
            Sw11 = ""
            Sw12 = ""
            Sw13 = ""
            Sw15 = ""
            Sw16 = ""
            Sw18 = ""
            Sw19 = ""
            Sw2 = ""
            Sw20 = ""
            Sw21 = ""
            Sw22 = ""
            Sw23 = ""
            Sw24 = ""
            Sw25 = ""
            Sw26 = ""
            Sw27 = ""
            Sw28 = ""
            Sw29 = ""
            Sw3 = ""
            Sw30 = ""
            Sw31 = ""
            Sw32 = ""
            Sw33 = ""
            Sw34 = ""
            Sw37 = ""
            Sw38 = ""
            Sw39 = ""
            Sw4 = ""
            Sw42 = ""
            Sw43 = ""
            Sw44 = ""
            Sw45 = ""
            Sw46 = ""
            Sw47 = ""
            Sw5 = ""
            Sw51 = ""
            Sw52 = ""
            Sw57 = ""
            Sw6 = ""
            Sw7 = ""
            Sw8 = ""
            Sw9 = ""
            testWorkStatus = ""
            Tusukyn = ""
            ug100 = ""
            vCode = ""
            voucherTestWork = ""
            vsCode = ""
            보훈감면환자 = ""
            본인부담차등대상 = ""
            비대면진료시범사업 = ""
            상종구조전환진료의뢰 = ""
            상종구조전환회송관리 = ""
            외래산정특례협진여부 = ""
            일차의료만성질환 = ""
            일차의료만성질환시범사업 = ""
            일차의료방문진료시범사업 = ""
            일차의료방문진료특정대상자 = ""
            자립준비대상자 = ""
            장애인주치의 = ""
            장애인주치의검진바우처 = ""
            코로나19진단검사여부 = ""
            코로나19진단검사여부제외 = ""
        End Sub
    End Structure

    ''' <summary>
    ''' The figures dateCalculate leaves in calculateDateRecord.totR; the example prints chongKumak,
    ''' bonKumak and chungKumak from it. The p30, p50, p80 and p90 groups each have BonKumak,
    ''' ChongKumak, ChungKumak, CoronaKumak, GasanKumak, Kumak1 and Kumak2. drgIlsu is the one
    ''' Integer, drgJaeryoAdd the one Boolean, and the strings include bonIndex, drgCode and yType.
    ''' </summary>
    Public Structure totalRecord
        Public aChongKumak As Double
        Public ackGubun As String
        Public addBigup As Double
        Public admbonKumak As Double
        Public admdmdKumak As Double
        Public admSpecialcode As String
        Public AKumak1 As Double
        Public AKumak2 As Double
        Public allChongKumak As Double
        Public bBonKumak As Double
        Public bChongKumak As Double
        Public bChungKumak As Double
        Public bhChongKumak As Double
        Public bigupKumak As Double
        Public BKumak1 As Double
        Public BKumak2 As Double
        Public boBonKumak As Double
        Public bohunExBonKumak As Double
        Public bohunExChongKumak As Double
        Public bonGubun As String
        ''' <summary>
        ''' Text here, while jyRecord and treatmentRecord hold bonIndex as a Double.
        ''' </summary>
        Public bonIndex As String
        Public bonKumak As Double
        Public bonPercent As Double
        Public boSikdae As Double
        Public cbonPercent As Double
        Public cctPercent As Double
        Public cdBonKumak As Double
        Public cdChongKumak As Double
        Public chongKumak As Double
        Public chunaBonKumak As Double
        Public chunaChongKumak As Double
        Public chunaChungKumak As Double
        Public chunaKumak5 As Double
        Public chunaKumak8 As Double
        Public chungKumak As Double
        Public coronaBigupJiwonKumak As Double
        Public coronaBigupKumak As Double
        Public coronaBonKumak As Double
        Public coronaChongKumak As Double
        Public coronaExKumak As Double
        Public coronaHomeKumak As Double
        Public coronaKumak As Double
        Public counselKumak As Double
        Public covidBonKumak As Double
        Public covidChongKumak As Double
        Public covidChungKumak As Double
        Public covidInjKumak As Double
        Public covInjKumak As Double
        Public covMedBonKumak As Double
        Public covMedChongKumak As Double
        Public covMedKumak As Double
        Public CT1 As Double
        Public CT2 As Double
        Public CTkumak As Double
        Public ctPercent As Double
        Public DaebulKumak As Double
        Public dietBon As Double
        Public dietChung As Double
        Public dietGPercent As Double
        Public dietPercent As Double
        Public diffBonKumak As Double
        Public diffChongKumak As Double
        Public dmdKumak As Double
        Public dmdRest As Double
        Public drgBaseIbwonKumak As Double
        Public drgBonKumak As Double
        Public drgChongKumak As Double
        Public drgChungKumak As Double
        Public drgCode As String
        Public drgIlsu As Integer
        Public drgJaeryoAdd As Boolean
        Public drgName As String
        Public drgSebu As String
        Public drgSikdaeBon As Double
        Public drKumak As Double
        Public drugMargin As Double
        Public Duty As String
        Public exceptionCTKumak1 As Double
        Public exceptionCTKumak2 As Double
        Public exceptionKumak As Double
        Public exemptKumak As Double
        Public exJinchalKumak As Double
        Public exLabKumak As Double
        Public gasanKumak As Double
        Public gasanSikdae As Double
        Public gasanYul As Double
        Public ghKumak As Double
        Public Gonghyu As String
        Public herbsBonKumk As Double
        Public herbsBonPercent As Double
        Public herbsChongKumak As Double
        Public herbsChungKumak As Double
        Public herbsKumak1 As Double
        Public herbsKumak2 As Double
        Public hideTuberKumak As Double
        Public houseBonKumak As Double
        Public houseChongKumak As Double
        Public hpBonKumak As Double
        Public hpChongKumak As Double
        Public hpvBonKumak As Double
        Public hpvChongKumak As Double
        Public hyBonKumak As Double
        Public hyChongKumak As Double
        Public ib1Kumak As Double
        Public ib2Kumak As Double
        Public ibBonKumak As Double
        Public ibChongKumak As Double
        Public ibChungKumak As Double
        Public ibwon2RoomKumak As Double
        Public ibwon2RoomKumak1 As Double
        Public ibwon2RoomKumak2 As Double
        Public ibwon2RoomKumakNP As Double
        Public ibwon3RoomKumak As Double
        Public ibwon3RoomKumak1 As Double
        Public ibwon3RoomKumak2 As Double
        Public ibwon3RoomKumakNP As Double
        Public ibwonKumak1 As Double
        Public ibwonKumak2 As Double
        Public ibwonRoomBonKumak As Double
        Public ibwonRoomChongKumak As Double
        Public inspectKumak As Double
        Public isolationRoomKumak As Double
        Public jaeryoBon As Double
        Public jaeryoChung As Double
        Public jaeryoKumak As Double
        Public jangKumak As Double
        Public jhBonKumak As Double
        Public jinBon As Double
        Public jinChung As Double
        Public jinKumak As Double
        Public jiwonKumak As Double
        Public Kumak1 As Double
        Public Kumak2 As Double
        Public Kumak3 As Double
        Public Kumak4 As Double
        Public Kumak5 As Double
        Public Kumak6 As Double
        Public Kumak7 As Double
        Public Kumak8 As Double
        Public laChongKumak As Double
        Public mediRePresKumak As Double
        Public MRI1 As Double
        Public MRI2 As Double
        Public MRIKumak As Double
        Public msBonKumak As Double
        Public msChongKumak As Double
        Public msChongKumakEx As Double
        Public msChungKumak As Double
        Public Night As String
        Public notPayKumak As Double
        Public npInjBon As Double
        Public npInjChung As Double
        Public npInjKumak As Double
        Public opBonKumak As Double
        Public opChongKumak As Double
        Public opChungKumak As Double
        Public outChongKumak As Double
        Public outCTKumak As Double
        Public p30BonKumak As Double
        Public p30ChongKumak As Double
        Public p30ChungKumak As Double
        Public p30CoronaKumak As Double
        Public p30GasanKumak As Double
        Public p30Kumak1 As Double
        Public p30Kumak2 As Double
        Public p50BonKumak As Double
        Public p50ChongKumak As Double
        Public p50ChungKumak As Double
        Public p50CoronaKumak As Double
        Public p50GasanKumak As Double
        Public p50Kumak1 As Double
        Public p50Kumak2 As Double
        Public p80BonKumak As Double
        Public p80ChongKumak As Double
        Public p80ChungKumak As Double
        Public p80CoronaKumak As Double
        Public p80GasanKumak As Double
        Public p80Kumak1 As Double
        Public p80Kumak2 As Double
        Public p90BonKumak As Double
        Public p90ChongKumak As Double
        Public p90ChungKumak As Double
        Public p90CoronaKumak As Double
        Public p90GasanKumak As Double
        Public p90Kumak1 As Double
        Public p90Kumak2 As Double
        Public pBChungKumak As Double
        Public pBonKumak As Double
        Public pChongKumak As Double
        Public pChungKumak As Double
        Public pCoronaJiwonKumak As Double
        Public pDiffBonKumak As Double
        Public pDiffChongKumak As Double
        Public pGasanKumak As Double
        Public pGasanPer As Double
        Public pregBigup As Double
        Public pregKumak As Double
        Public pregRest As Double
        Public pregYn As String
        Public psyBonKumak As Double
        Public psyChongKumak As Double
        Public psyChungKumak As Double
        Public psyKumak1 As Double
        Public psyKumak2 As Double
        Public psyPercent As Double
        Public requestBonKumak As Double
        Public requestChungKumak As Double
        Public requestKumak As Double
        Public resClinicKumak As Double
        Public sangKumak As Double
        Public satJinchal As Double
        Public sBonKumak As Double
        Public sChong As Double
        Public shChongKumak As Double
        Public Sikdae As Double
        Public tejangKumak As Double
        Public toyakBon As Double
        Public toyakChung As Double
        Public trafficBon As Double
        Public trafficChung As Double
        Public trafficKumak As Double
        Public uChongKumak As Double
        Public uKumak1 As Double
        Public uKumak2 As Double
        Public vCode As String
        Public yakKumak As Double
        Public yeweYakKumak As Double
        Public yType As String
        Public Sub Initialize()
            aChongKumak = 0
            ackGubun = ""
            addBigup = 0
            admbonKumak = 0
            admdmdKumak = 0
            admSpecialcode = ""
            AKumak1 = 0
            AKumak2 = 0
            allChongKumak = 0
            bBonKumak = 0
            bChongKumak = 0
            bChungKumak = 0
            bhChongKumak = 0
            bigupKumak = 0
            BKumak1 = 0
            BKumak2 = 0
            boBonKumak = 0
            bohunExBonKumak = 0
            bohunExChongKumak = 0
            bonGubun = ""
            bonIndex = ""
            bonKumak = 0
            bonPercent = 0
            boSikdae = 0
            cbonPercent = 0
            cctPercent = 0
            cdBonKumak = 0
            cdChongKumak = 0
            chongKumak = 0
            chunaBonKumak = 0
            chunaChongKumak = 0
            chunaChungKumak = 0
            chunaKumak5 = 0
            chunaKumak8 = 0
            chungKumak = 0
            coronaBigupJiwonKumak = 0
            coronaBigupKumak = 0
            coronaBonKumak = 0
            coronaChongKumak = 0
            coronaExKumak = 0
            coronaHomeKumak = 0
            coronaKumak = 0
            counselKumak = 0
            covidBonKumak = 0
            covidChongKumak = 0
            covidChungKumak = 0
            covidInjKumak = 0
            covInjKumak = 0
            covMedBonKumak = 0
            covMedChongKumak = 0
            covMedKumak = 0
            CT1 = 0
            CT2 = 0
            CTkumak = 0
            ctPercent = 0
            DaebulKumak = 0
            dietBon = 0
            dietChung = 0
            dietGPercent = 0
            dietPercent = 0
            diffBonKumak = 0
            diffChongKumak = 0
            dmdKumak = 0
            dmdRest = 0
            drgBaseIbwonKumak = 0
            drgBonKumak = 0
            drgChongKumak = 0
            drgChungKumak = 0
            drgCode = ""
            drgIlsu = 0
            drgJaeryoAdd = False
            drgName = ""
            drgSebu = ""
            drgSikdaeBon = 0
            drKumak = 0
            drugMargin = 0
            Duty = ""
            exceptionCTKumak1 = 0
            exceptionCTKumak2 = 0
            exceptionKumak = 0
            exemptKumak = 0
            exJinchalKumak = 0
            exLabKumak = 0
            gasanKumak = 0
            gasanSikdae = 0
            gasanYul = 0
            ghKumak = 0
            Gonghyu = ""
            herbsBonKumk = 0
            herbsBonPercent = 0
            herbsChongKumak = 0
            herbsChungKumak = 0
            herbsKumak1 = 0
            herbsKumak2 = 0
            hideTuberKumak = 0
            houseBonKumak = 0
            houseChongKumak = 0
            hpBonKumak = 0
            hpChongKumak = 0
            hpvBonKumak = 0
            hpvChongKumak = 0
            hyBonKumak = 0
            hyChongKumak = 0
            ib1Kumak = 0
            ib2Kumak = 0
            ibBonKumak = 0
            ibChongKumak = 0
            ibChungKumak = 0
            ibwon2RoomKumak = 0
            ibwon2RoomKumak1 = 0
            ibwon2RoomKumak2 = 0
            ibwon2RoomKumakNP = 0
            ibwon3RoomKumak = 0
            ibwon3RoomKumak1 = 0
            ibwon3RoomKumak2 = 0
            ibwon3RoomKumakNP = 0
            ibwonKumak1 = 0
            ibwonKumak2 = 0
            ibwonRoomBonKumak = 0
            ibwonRoomChongKumak = 0
            inspectKumak = 0
            isolationRoomKumak = 0
            jaeryoBon = 0
            jaeryoChung = 0
            jaeryoKumak = 0
            jangKumak = 0
            jhBonKumak = 0
            jinBon = 0
            jinChung = 0
            jinKumak = 0
            jiwonKumak = 0
            Kumak1 = 0
            Kumak2 = 0
            Kumak3 = 0
            Kumak4 = 0
            Kumak5 = 0
            Kumak6 = 0
            Kumak7 = 0
            Kumak8 = 0
            laChongKumak = 0
            mediRePresKumak = 0
            MRI1 = 0
            MRI2 = 0
            MRIKumak = 0
            msBonKumak = 0
            msChongKumak = 0
            msChongKumakEx = 0
            msChungKumak = 0
            Night = ""
            notPayKumak = 0
            npInjBon = 0
            npInjChung = 0
            npInjKumak = 0
            opBonKumak = 0
            opChongKumak = 0
            opChungKumak = 0
            outChongKumak = 0
            outCTKumak = 0
            p30BonKumak = 0
            p30ChongKumak = 0
            p30ChungKumak = 0
            p30CoronaKumak = 0
            p30GasanKumak = 0
            p30Kumak1 = 0
            p30Kumak2 = 0
            p50BonKumak = 0
            p50ChongKumak = 0
            p50ChungKumak = 0
            p50CoronaKumak = 0
            p50GasanKumak = 0
            p50Kumak1 = 0
            p50Kumak2 = 0
            p80BonKumak = 0
            p80ChongKumak = 0
            p80ChungKumak = 0
            p80CoronaKumak = 0
            p80GasanKumak = 0
            p80Kumak1 = 0
            p80Kumak2 = 0
            p90BonKumak = 0
            p90ChongKumak = 0
            p90ChungKumak = 0
            p90CoronaKumak = 0
            p90GasanKumak = 0
            p90Kumak1 = 0
            p90Kumak2 = 0
            pBChungKumak = 0
            pBonKumak = 0
            pChongKumak = 0
            pChungKumak = 0
            pCoronaJiwonKumak = 0
            pDiffBonKumak = 0
            pDiffChongKumak = 0
            pGasanKumak = 0
            pGasanPer = 0
            pregBigup = 0
            pregKumak = 0
            pregRest = 0
            pregYn = ""
            psyBonKumak = 0
            psyChongKumak = 0
            psyChungKumak = 0
            psyKumak1 = 0
            psyKumak2 = 0
            psyPercent = 0
            requestBonKumak = 0
            requestChungKumak = 0
            requestKumak = 0
            resClinicKumak = 0
            sangKumak = 0
            satJinchal = 0
            sBonKumak = 0
            sChong = 0
            shChongKumak = 0
            Sikdae = 0
            tejangKumak = 0
            toyakBon = 0
            toyakChung = 0
            trafficBon = 0
            trafficChung = 0
            trafficKumak = 0
            uChongKumak = 0
            uKumak1 = 0
            uKumak2 = 0
            vCode = ""
            yakKumak = 0
            yeweYakKumak = 0
            yType = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Treatment row used for trR in calculateDateRecord and accountCalculateRecord. It shares many
    ''' names and types with jyRecord (Danga, Ilto, Kumak1 to Kumak10, Haesu, Tejang as Doubles;
    ''' Chongto, Gyobu as Integers; bonIndex as Double). Its Booleans are autoSuga, dLiquid,
    ''' isInspect, isTrust, JT007Auto and tejangExist.
    ''' </summary>
    Public Structure treatmentRecord
        Public addCode As String
        Public Age As String
        Public AgeDanwi As String
        Public allKumak As Double
        Public Amp As String
        ''' <summary>
        ''' A Boolean, as in jyRecord; rvTrStructure keeps autoSuga as a string.
        ''' </summary>
        Public autoSuga As Boolean
        Public baseDanga As Double
        Public bedDay As String
        Public bedGubun As String
        Public bedIndex As String
        Public bedReason As String
        Public bedReasonText As String
        Public bedYmd As String
        Public bigupKumak As Double
        Public Bohoon As String
        Public bonIndex As Double
        Public bonKumak As Double
        Public bonPercent As Double
        Public cDanga As Double
        Public Chamgo As String
        Public Changeymd As String
        Public Chongto As Integer
        Public chungKumak As Double
        Public covMedType As String
        Public Danga As Double
        Public dementiaMedi As String
        Public dLiquid As Boolean
        Public docKind As String
        Public docMeonheo As String
        Public dpCode As String
        Public dpGubun As String
        Public dpresReason As String
        Public dpresYn As String
        Public dpYoyangkiho As String
        Public drgAddIbwonKumak As Double
        Public drgAddSuga As String
        Public drgBaseIbwonKumak As Double
        Public drgDanga As Double
        Public drgGasan As String
        Public drgGubun As String
        Public drgIndex As String
        Public drgKumak As Double
        Public drgNotItem As String
        Public drgPer As Double
        Public drgSono As String
        Public drgYCode As String
        Public drugMargin As Double
        Public drugMarginCode As String
        Public Dur As String
        Public ehCode As String
        Public emCode As String
        Public exCheck As String
        Public Extendcode As String
        Public Fymd As String
        Public Gasan As String
        Public gasanKumak As Double
        Public ghChk As String
        Public Giwang As String
        Public Gongsang As String
        Public Gu As String
        Public Gumsaymd As String
        Public Gyobu As Integer
        Public Haesu As Double
        Public Hanbang As String
        Public hCode As String
        Public hemoNot As String
        Public Htoyak As Double
        Public hyangMedi As String
        Public ibIndex As String
        Public ibwonKumak1 As Double
        Public ibwonKumak2 As Double
        Public Ilto As Double
        Public infectSupervision As String
        Public InOut As String
        Public isInspect As Boolean
        Public isTrust As Boolean
        Public Jinchal As String
        Public jkGu As String
        Public Jkymd As String
        Public JS005 As String
        Public JS006 As String
        Public JS007 As String
        Public JS008 As String
        Public JT001 As String
        Public JT007 As String
        Public JT007Auto As Boolean
        Public JT017 As String
        Public JT019 As String
        Public JT020 As String
        Public JT023 As String
        Public Junyong As String
        Public JunyongMyung As String
        Public Key As String
        Public Kumak As Double
        Public Kumak1 As Double
        Public Kumak10 As Double
        Public Kumak2 As Double
        Public Kumak3 As Double
        Public Kumak4 As Double
        Public Kumak5 As Double
        Public Kumak6 As Double
        Public Kumak7 As Double
        Public Kumak8 As Double
        Public Kumak9 As Double
        Public Kwamok As String
        Public LTCDRG As String
        Public Lymd As String
        Public maxIlto As Double
        Public mCode As String
        Public mDanga As Double
        Public medGubun As String
        Public naiChk As String
        Public noinChk As String
        Public notActing As String
        Public notAdd As String
        Public notAmount As String
        Public NotJumsu As String
        Public notPayAdd As String
        Public notWDrg As String
        Public npAddSuga As String
        Public npNot As String
        Public ohCode As String
        Public oJinchal As String
        Public omCode As String
        Public onlyMedicalJumsu As String
        Public originIlto As Double
        Public overChongto As Integer
        Public overNot As String
        Public restIlto As Double
        Public safeSupervision As String
        Public Saup As String
        Public selectKumak As Double
        Public shCode As String
        Public Simya As String
        Public smChk As String
        Public smCode As String
        Public Sungbun As String
        Public Susul As String
        Public Sutakgu As String
        Public Symd As String
        Public Tejang As Double
        Public tejangExist As Boolean
        Public TewonYak As String
        Public U100 As String
        Public Wecode As String
        Public wJX999 As String
        Public Yakgu As String
        Public yCode As String
        Public Yewe As String
        Public Ymd As String
        Public Yongbup As String
        Public Yoyangno As String
        Public ysCode As String
        Public ysMyung As String
        Public Sub Initialize()
            addCode = ""
            Age = ""
            AgeDanwi = ""
            allKumak = 0
            Amp = ""
            autoSuga = False
            baseDanga = 0
            bedDay = ""
            bedGubun = ""
            bedIndex = ""
            bedReason = ""
            bedReasonText = ""
            bedYmd = ""
            bigupKumak = 0
            Bohoon = ""
            bonIndex = 0
            bonKumak = 0
            bonPercent = 0
            cDanga = 0
            Chamgo = ""
            Changeymd = ""
            Chongto = 0
            chungKumak = 0
            covMedType = ""
            Danga = 0
            dementiaMedi = ""
            dLiquid = False
            docKind = ""
            docMeonheo = ""
            dpCode = ""
            dpGubun = ""
            dpresReason = ""
            dpresYn = ""
            dpYoyangkiho = ""
            drgAddIbwonKumak = 0
            drgAddSuga = ""
            drgBaseIbwonKumak = 0
            drgDanga = 0
            drgGasan = ""
            drgGubun = ""
            drgIndex = ""
            drgKumak = 0
            drgNotItem = ""
            drgPer = 0
            drgSono = ""
            drgYCode = ""
            drugMargin = 0
            drugMarginCode = ""
            Dur = ""
            ehCode = ""
            emCode = ""
            exCheck = ""
            Extendcode = ""
            Fymd = ""
            Gasan = ""
            gasanKumak = 0
            ghChk = ""
            Giwang = ""
            Gongsang = ""
            Gu = ""
            Gumsaymd = ""
            Gyobu = 0
            Haesu = 0
            Hanbang = ""
            hCode = ""
            hemoNot = ""
            Htoyak = 0
            hyangMedi = ""
            ibIndex = ""
            ibwonKumak1 = 0
            ibwonKumak2 = 0
            Ilto = 0
            infectSupervision = ""
            InOut = ""
            isInspect = False
            isTrust = False
            Jinchal = ""
            jkGu = ""
            Jkymd = ""
            JS005 = ""
            JS006 = ""
            JS007 = ""
            JS008 = ""
            JT001 = ""
            JT007 = ""
            JT007Auto = False
            JT017 = ""
            JT019 = ""
            JT020 = ""
            JT023 = ""
            Junyong = ""
            JunyongMyung = ""
            Key = ""
            Kumak = 0
            Kumak1 = 0
            Kumak10 = 0
            Kumak2 = 0
            Kumak3 = 0
            Kumak4 = 0
            Kumak5 = 0
            Kumak6 = 0
            Kumak7 = 0
            Kumak8 = 0
            Kumak9 = 0
            Kwamok = ""
            LTCDRG = ""
            Lymd = ""
            maxIlto = 0
            mCode = ""
            mDanga = 0
            medGubun = ""
            naiChk = ""
            noinChk = ""
            notActing = ""
            notAdd = ""
            notAmount = ""
            NotJumsu = ""
            notPayAdd = ""
            notWDrg = ""
            npAddSuga = ""
            npNot = ""
            ohCode = ""
            oJinchal = ""
            omCode = ""
            onlyMedicalJumsu = ""
            originIlto = 0
            overChongto = 0
            overNot = ""
            restIlto = 0
            safeSupervision = ""
            Saup = ""
            selectKumak = 0
            shCode = ""
            Simya = ""
            smChk = ""
            smCode = ""
            Sungbun = ""
            Susul = ""
            Sutakgu = ""
            Symd = ""
            Tejang = 0
            tejangExist = False
            TewonYak = ""
            U100 = ""
            Wecode = ""
            wJX999 = ""
            Yakgu = ""
            yCode = ""
            Yewe = ""
            Ymd = ""
            Yongbup = ""
            Yoyangno = ""
            ysCode = ""
            ysMyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Holds only ID; used as rvSubjectListStructure.usrR, whose Initialize sets ID to "".
    ''' </summary>
    Public Structure userRecord
        Public ID As String
        Public Sub Initialize()
            ID = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Patient record of strings with Auto a Double and ptSeq an Integer. IbDc and WeDc are strings
    ''' here but Doubles in wjtRecord, so moving them needs a conversion, and CDbl fails on "".
    ''' </summary>
    Public Structure wjRecord
        Public Auto As Double
        Public bigupChk As String
        Public birthDay As String
        Public Black As String
        Public Bunji As String
        Public Chamgo As String
        Public Chart As String
        Public cSuname As String
        Public Email As String
        Public encType As String
        Public Etc1 As String
        Public Etc10 As String
        Public Etc11 As String
        Public Etc12 As String
        Public Etc13 As String
        Public Etc14 As String
        Public Etc15 As String
        Public Etc2 As String
        Public Etc21 As String
        Public Etc3 As String
        Public Etc4 As String
        Public Etc5 As String
        Public Etc6 As String
        Public Etc7 As String
        Public Etc8 As String
        Public Etc9 As String
        Public Fymd As String
        Public Gongje As String
        Public Hanbang As String
        Public hpTel As String
        ''' <summary>
        ''' Text here, unlike wjtRecord's Double IbDc.
        ''' </summary>
        Public IbDc As String
        Public Jinchal As String
        Public Jumin As String
        Public juso As String
        Public Kwamok As String
        Public Lymd As String
        Public Mansung As String
        Public Marry As String
        Public Memo As String
        Public motherJumin As String
        Public motherName As String
        Public patientIndex As String
        Public Post As String
        Public Pregnant As String
        Public ptSeq As Integer
        Public Rtf As String
        Public Sex As String
        Public Suname As String
        Public Tel As String
        Public Um As String
        Public Username As String
        Public WeDc As String
        Public Wekuk As String
        Public Xray As String
        Public Sub Initialize()
            Auto = 0
            bigupChk = ""
            birthDay = ""
            Black = ""
            Bunji = ""
            Chamgo = ""
            Chart = ""
            cSuname = ""
            Email = ""
            encType = ""
            Etc1 = ""
            Etc10 = ""
            Etc11 = ""
            Etc12 = ""
            Etc13 = ""
            Etc14 = ""
            Etc15 = ""
            Etc2 = ""
            Etc21 = ""
            Etc3 = ""
            Etc4 = ""
            Etc5 = ""
            Etc6 = ""
            Etc7 = ""
            Etc8 = ""
            Etc9 = ""
            Fymd = ""
            Gongje = ""
            Hanbang = ""
            hpTel = ""
            IbDc = ""
            Jinchal = ""
            Jumin = ""
            juso = ""
            Kwamok = ""
            Lymd = ""
            Mansung = ""
            Marry = ""
            Memo = ""
            motherJumin = ""
            motherName = ""
            patientIndex = ""
            Post = ""
            Pregnant = ""
            ptSeq = 0
            Rtf = ""
            Sex = ""
            Suname = ""
            Tel = ""
            Um = ""
            Username = ""
            WeDc = ""
            Wekuk = ""
            Xray = ""
        End Sub
    End Structure

    ''' <summary>
    ''' The patient record that injukReadFromChart fills in the example's PriceDay. The rest of the
    ''' day's steps then use its Jumin, and ibwonReadFromYmd also uses its Suname. Every field is a
    ''' string except IbDc and WeDc, which are Doubles.
    ''' </summary>
    Public Structure wjtRecord
        Public acceptNO As String
        Public bhEtc1 As String
        Public birthDay As String
        Public bohunIndex As String
        Public bohunNO As String
        Public Bunji As String
        Public Chamgo As String
        Public Chart As String
        Public Chymd As String
        Public cSuname As String
        Public Email As String
        Public Etc11 As String
        Public Fymd As String
        Public Gonjeno As String
        Public hpTel As String
        ''' <summary>
        ''' A Double here; wjRecord holds IbDc as a string.
        ''' </summary>
        Public IbDc As Double
        Public jaboKiho As String
        Public jangBunryu As String
        Public Jinchal As String
        Public Jongbl As String
        ''' <summary>
        ''' PriceDay passes this to ibwonReadFromYmd and jrReadFromRs for each row, so it must be
        ''' read before the visit loop starts.
        ''' </summary>
        Public Jumin As String
        Public Jungno As String
        Public juso As String
        Public Kwamok As String
        Public Kwange As String
        Public Lymd As String
        Public Mansung As String
        Public Okymd As String
        Public patientIndex As String
        Public Pibojumin As String
        Public Piboname As String
        Public Post As String
        Public Rtf As String
        Public Sagoymd As String
        Public SaupKiho As String
        Public saupMyung As String
        Public Sex As String
        Public sisulKiho As String
        Public Suname As String
        Public Sungkiho As String
        Public Tel As String
        Public Upchemyung As String
        Public vouchNO As String
        Public WeDc As Double
        Public Wj1 As String
        Public Wj10 As String
        Public Wj11 As String
        Public Wj12 As String
        Public Wj13 As String
        Public Wj14 As String
        Public Wj15 As String
        Public Wj16 As String
        Public Wj17 As String
        Public Wj2 As String
        Public Wj22 As String
        Public Wj23 As String
        Public Wj24 As String
        Public Wj25 As String
        Public Wj3 As String
        Public Wj9 As String
        Public Xray As String
        Public Yuhyung As String
        Public Sub Initialize()
            acceptNO = ""
            bhEtc1 = ""
            birthDay = ""
            bohunIndex = ""
            bohunNO = ""
            Bunji = ""
            Chamgo = ""
            Chart = ""
            Chymd = ""
            cSuname = ""
            Email = ""
            Etc11 = ""
            Fymd = ""
            Gonjeno = ""
            hpTel = ""
            IbDc = 0
            jaboKiho = ""
            jangBunryu = ""
            Jinchal = ""
            Jongbl = ""
            Jumin = ""
            Jungno = ""
            juso = ""
            Kwamok = ""
            Kwange = ""
            Lymd = ""
            Mansung = ""
            Okymd = ""
            patientIndex = ""
            Pibojumin = ""
            Piboname = ""
            Post = ""
            Rtf = ""
            Sagoymd = ""
            SaupKiho = ""
            saupMyung = ""
            Sex = ""
            sisulKiho = ""
            Suname = ""
            Sungkiho = ""
            Tel = ""
            Upchemyung = ""
            vouchNO = ""
            WeDc = 0
            Wj1 = ""
            Wj10 = ""
            Wj11 = ""
            Wj12 = ""
            Wj13 = ""
            Wj14 = ""
            Wj15 = ""
            Wj16 = ""
            Wj17 = ""
            Wj2 = ""
            Wj22 = ""
            Wj23 = ""
            Wj24 = ""
            Wj25 = ""
            Wj3 = ""
            Wj9 = ""
            Xray = ""
            Yuhyung = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Haesu and MinusPct are Integers here but Doubles in jyRecord. dayChk, haesuChk, AddPct and
    ''' Chongto are also Integers; Danga, Ilto, kDanga, Tejang and the Wg, Ilto and childIlto limits
    ''' are Doubles, and the rest are strings.
    ''' </summary>
    Public Structure wysRecord
        Public addIlto As Double
        Public AddPct As Integer
        Public addWg As Double
        Public Age As String
        Public AgeDanwi As String
        Public Amp As String
        Public Basis As String
        Public Bigup As String
        Public Bohoon As String
        Public bubCode As String
        Public buCode As String
        Public Bunryu As String
        Public Chamgo As String
        Public childIlto1 As Double
        Public childIlto2 As Double
        Public childIlto3 As Double
        Public childIlto4 As Double
        Public Chongto As Integer
        Public Code As String
        Public Danga As Double
        Public Danwi As String
        Public dayCheck As String
        Public dayChk As Integer
        Public dCode As String
        Public Dur As String
        Public engMyung As String
        Public Etc11 As String
        Public Etc9 As String
        Public Extendcode As String
        Public Gasan As String
        Public ghChk As String
        Public gmCode As String
        Public Gongsang As String
        Public gsChk As String
        Public Gu As String
        ''' <summary>
        ''' An Integer, while jyRecord, treatmentRecord and rvTrStructure hold Haesu as a Double;
        ''' assigning 1.5 from those gives 2 here.
        ''' </summary>
        Public Haesu As Integer
        Public haesuChk As Integer
        Public hCode As String
        Public hemoNot As String
        Public Ilto As Double
        Public Jinchal As String
        Public Jobang As String
        Public Jungji As String
        Public Junyong As String
        Public kDanga As Double
        Public korMyung As String
        Public maChk As String
        Public maxIlto As Double
        Public maxSoato As Double
        Public maxWg As Double
        Public mCode As String
        Public minIlto As Double
        ''' <summary>
        ''' An Integer here but a Double in jyRecord, so a value such as 12.5 copied in becomes 12
        ''' under round-to-even.
        ''' </summary>
        Public MinusPct As Integer
        Public minWg As Double
        Public Multiple As String
        Public naiChk As String
        Public Neuro As String
        Public noinChk As String
        Public notActing As String
        Public notBatch As String
        Public NotJumsu As String
        Public NotLDRG As String
        Public notPayAdd As String
        Public notSelect As String
        Public npNot As String
        Public onlyMedicalJumsu As String
        Public overNot As String
        Public productCode As String
        Public ReadResult As String
        Public satChk As String
        Public skCode As String
        Public smChk As String
        Public spCode As String
        Public Special As String
        Public spMyung As String
        Public subChk As String
        Public Sungbun As String
        Public Sutakgu As String
        Public Tejang As Double
        Public weChk As String
        Public Wys1 As String
        Public Wys10 As String
        Public Wys11 As String
        Public Wys12 As String
        Public Wys13 As String
        Public Wys2 As String
        Public Wys27 As String
        Public Wys3 As String
        Public Wys4 As String
        Public Wys5 As String
        Public Wys7 As String
        Public Wys8 As String
        Public Wys9 As String
        Public xrayChk As String
        Public Yakgu As String
        Public yCode As String
        Public ycodeChk As String
        Public Yewe As String
        Public Ymd As String
        Public Yongbup As String
        Public Yoyangno As String
        Public Sub Initialize()
            addIlto = 0
            AddPct = 0
            addWg = 0
            Age = ""
            AgeDanwi = ""
            Amp = ""
            Basis = ""
            Bigup = ""
            Bohoon = ""
            bubCode = ""
            buCode = ""
            Bunryu = ""
            Chamgo = ""
            childIlto1 = 0
            childIlto2 = 0
            childIlto3 = 0
            childIlto4 = 0
            Chongto = 0
            Code = ""
            Danga = 0
            Danwi = ""
            dayCheck = ""
            dayChk = 0
            dCode = ""
            Dur = ""
            engMyung = ""
            Etc11 = ""
            Etc9 = ""
            Extendcode = ""
            Gasan = ""
            ghChk = ""
            gmCode = ""
            Gongsang = ""
            gsChk = ""
            Gu = ""
            Haesu = 0
            haesuChk = 0
            hCode = ""
            hemoNot = ""
            Ilto = 0
            Jinchal = ""
            Jobang = ""
            Jungji = ""
            Junyong = ""
            kDanga = 0
            korMyung = ""
            maChk = ""
            maxIlto = 0
            maxSoato = 0
            maxWg = 0
            mCode = ""
            minIlto = 0
            MinusPct = 0
            minWg = 0
            Multiple = ""
            naiChk = ""
            Neuro = ""
            noinChk = ""
            notActing = ""
            notBatch = ""
            NotJumsu = ""
            NotLDRG = ""
            notPayAdd = ""
            notSelect = ""
            npNot = ""
            onlyMedicalJumsu = ""
            overNot = ""
            productCode = ""
            ReadResult = ""
            satChk = ""
            skCode = ""
            smChk = ""
            spCode = ""
            Special = ""
            spMyung = ""
            subChk = ""
            Sungbun = ""
            Sutakgu = ""
            Tejang = 0
            weChk = ""
            Wys1 = ""
            Wys10 = ""
            Wys11 = ""
            Wys12 = ""
            Wys13 = ""
            Wys2 = ""
            Wys27 = ""
            Wys3 = ""
            Wys4 = ""
            Wys5 = ""
            Wys7 = ""
            Wys8 = ""
            Wys9 = ""
            xrayChk = ""
            Yakgu = ""
            yCode = ""
            ycodeChk = ""
            Yewe = ""
            Ymd = ""
            Yongbup = ""
            Yoyangno = ""
        End Sub
    End Structure

End Class
