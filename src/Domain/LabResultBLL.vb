Namespace Cylaza.Mediware.CAS.Domain

    Public Class LabResultBLL

        Public Function FavouriteProcResult(ByVal doCode As String, ByVal pt_no As String) As DataTable
            ' The patient's results of the doctor's favourite investigations, by collection time.
            Return DataHelper.GetTable("SELECT R.PD_CODE, NVL(P.PDC_ALIAS, P.PDC_DESC) AS alias_name, R.BMD_DATE AS Bmd_coll, NVL(R.TSC_RESULT, R.TSN_RESULT) AS Result " &
                "FROM LAB_RESULT R JOIN PROCEDURES P ON P.PD_CODE = R.PD_CODE " &
                "WHERE R.PT_NO = @p1 AND R.PD_CODE IN (SELECT PD_CODE FROM INVESTIGATION_FAV WHERE DO_CODE = @p0) ORDER BY R.BMD_DATE, alias_name", doCode & "", pt_no & "")
        End Function

        ''' <summary>The differential count of a sample line.</summary>
        Public Function GetDifferentialCountResult(ByVal bmcSlno As Object, ByVal bmcCnt As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM LAB_DIFF_COUNT WHERE BMC_SLNO = @p0 AND BMC_CNT = @p1", bmcSlno, bmcCnt)
        End Function

        ''' <summary>
        ''' The formatted result of a sample line of test pdCode in panel pdCodeSub: kept in a document
        ''' (tsc_resultinfile Y, tsc_resultfilePATH, tsc_resultfilename) or in the row (Scandata).
        ''' </summary>
        Public Function GetFormatedFormResult(ByVal bmcSlno As Object, ByVal bmcCnt As String, ByVal pdCode As String, ByVal pdCodeSub As String) As DataTable
            Return DataHelper.GetTable("SELECT TSC_RESULTINFILE AS tsc_resultinfile, TSC_RESULTFILEPATH AS tsc_resultfilePATH, TSC_RESULTFILENAME AS tsc_resultfilename, SCANDATA AS Scandata FROM LAB_RESULT WHERE BMC_SLNO = @p0 AND BMC_CNT = @p1 AND PD_CODE = @p2 AND NVL(TSC_PDCODESUB, PD_CODE) = @p3", bmcSlno, bmcCnt, pdCode, pdCodeSub)
        End Function

        ''' <summary>The free-form result (FREEFORMRESULT, RTF or text) of a sample line.</summary>
        Public Function GetFreeFormResult(ByVal bmcSlno As Object, ByVal bmcCnt As String) As DataTable
            Return DataHelper.GetTable("SELECT FREEFORMRESULT FROM LAB_FREEFORM WHERE BMC_SLNO = @p0 AND BMC_CNT = @p1", bmcSlno, bmcCnt)
        End Function

        ''' <summary>The glucose tolerance test rows of a sample line, in their order.</summary>
        Public Function GetGlucoseToleranceTest(ByVal bmcSlno As Object, ByVal bmcCnt As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM LAB_GTT WHERE BMC_SLNO = @p0 AND BMC_CNT = @p1 ORDER BY GTN_ORDER", bmcSlno, bmcCnt)
        End Function

        ''' <summary>The histopathology reports of a sample (TSC_MAIN_PDCODESUB: the test each reports).</summary>
        Public Function GetHistopathology(ByVal bmcSlno As Object, ByVal value2 As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM LAB_HISTOPATHOLOGY WHERE BMC_SLNO = @p0", bmcSlno)
        End Function

        ''' <summary>The hospital's abnormal and panic results that no doctor has viewed yet (ABNORMALCOUNT, PANICCOUNT).</summary>
        Public Function getLabResultAlertCount(ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT SUM(CASE WHEN TSC_ABNORMAL = 'Y' THEN 1 ELSE 0 END) AS ABNORMALCOUNT, SUM(CASE WHEN TSC_PANIC = 'Y' THEN 1 ELSE 0 END) AS PANICCOUNT " &
                "FROM LAB_RESULT WHERE MH_CODE = @p0 AND NVL(BMC_DOCVIEWED, 'N') = 'N'", hoCode)
        End Function

        ''' <summary>
        ''' The lab result lines of the patient from the day of dtFrom to the day of dtTo, with their test
        ''' (PDC_PRINT, PDC_REPTYPE, PDN_ORDER), group (PG_CODE, PGC_DESC, PGN_ORDER), panel (tsc_pdcodesub,
        ''' TESTGROUPDESC) and panic/abnormal as 1 or 0. sMode "S": only the tests that the doctor sDoctor
        ''' chose for the right panel.
        ''' </summary>
        Public Function GetLabResults(ByVal pT_NO As String, ByVal m_datStrtDte As Date, ByVal m_datEndDte As Date, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String, ByVal value7 As String, ByVal sDoctor As String, ByVal sMode As String, ByVal value10 As Integer, ByVal value11 As String, ByVal value12 As Integer, ByVal value13 As String) As DataTable
            Dim sql As String = "SELECT R.BMC_SLNO, R.BMC_CNT, R.PT_NO, R.DO_CODE, R.BMD_DATE, R.PD_CODE, NVL(R.TSC_PDCODESUB, R.PD_CODE) AS tsc_pdcodesub," &
                " R.TSC_CHECKED, R.TSC_RESULT, R.TSN_RESULT, R.TSN_FROM_NORM, R.TSN_TO_NORM, R.TSC_NORMAL, R.TSC_UNITS, R.TSC_RESULTSYMBOL AS tsc_resultsymbol," &
                " R.TESTREMARKS, R.TSC_ADVICE AS tsc_advice, R.TSC_RESULTHIDE, R.TSC_ABNORMAL, R.TSC_PANIC, R.DOCTORVIEWREMARKS AS DoctorViewRemarks, R.PATIENTINFORMREMARKS AS PatientInformRemarks," &
                " DECODE(R.TSC_PANIC, 'Y', 1, 0) AS panic, DECODE(R.TSC_ABNORMAL, 'Y', 1, 0) AS abnormal," &
                " P.PDC_PRINT, P.PDC_REPTYPE, P.PDN_ORDER, P.PG_CODE, G.PGC_DESC, NVL(G.PGN_ORDER, 0) AS PGN_ORDER, S.PDC_DESC AS TESTGROUPDESC" &
                " FROM LAB_RESULT R JOIN PROCEDURES P ON P.PD_CODE = R.PD_CODE LEFT JOIN PROCEDURE_GROUP G ON G.PG_CODE = P.PG_CODE" &
                " LEFT JOIN PROCEDURES S ON S.PD_CODE = NVL(R.TSC_PDCODESUB, R.PD_CODE)" &
                " WHERE R.PT_NO = @p0 AND R.BMD_DATE >= @p1 AND R.BMD_DATE < @p2"
            If sMode = "S" Then sql &= " AND R.PD_CODE IN (SELECT PD_CODE FROM LAB_RIGHTPANEL_TEST WHERE DO_CODE = @p3)"
            Return DataHelper.GetTable(sql & " ORDER BY R.BMD_DATE, R.BMC_SLNO, R.BMC_CNT", pT_NO, m_datStrtDte.Date, m_datEndDte.Date.AddDays(1), sDoctor)
        End Function

        ''' <summary>The microbiology report of a sample line, a row per antibiotic in its order.</summary>
        Public Function GetMicrobiology(ByVal bmcSlno As Object, ByVal bmcCnt As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM LAB_MICROBIOLOGY WHERE BMC_SLNO = @p0 AND BMC_CNT = @p1 ORDER BY MRN_ORDER", bmcSlno, bmcCnt)
        End Function

        ''' <summary>The normal values of the tests of a sample (BMC_CNT the line, PDC_REPTYPE, IMM_NORMVAL_DESC, IMM_NORMVAL_from, IMM_NORMVAL_to).</summary>
        Public Function GetNormalValue(ByVal bmcSlno As Object, ByVal value2 As String) As DataTable
            Return DataHelper.GetTable("SELECT R.BMC_CNT, P.PDC_REPTYPE, N.IMM_NORMVAL_DESC, N.IMM_NORMVAL_FROM AS IMM_NORMVAL_from, N.IMM_NORMVAL_TO AS IMM_NORMVAL_to FROM LAB_RESULT R JOIN PROCEDURES P ON P.PD_CODE = R.PD_CODE JOIN LAB_NORMAL_VALUE N ON N.PD_CODE = R.PD_CODE WHERE R.BMC_SLNO = @p0 ORDER BY R.BMC_CNT", bmcSlno)
        End Function

        ''' <summary>The semen analysis of a sample line.</summary>
        Public Function GetSemenAnalysis(ByVal bmcSlno As Object, ByVal bmcCnt As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM LAB_SEMEN WHERE BMC_SLNO = @p0 AND BMC_CNT = @p1", bmcSlno, bmcCnt)
        End Function

        ''' <summary>The stool test of a sample line.</summary>
        Public Function GetStoolTestResult(ByVal bmcSlno As Object, ByVal bmcCnt As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM LAB_STOOL WHERE BMC_SLNO = @p0 AND BMC_CNT = @p1", bmcSlno, bmcCnt)
        End Function

        ''' <summary>The urine microscopy of a sample line.</summary>
        Public Function GetUrineMicroResult(ByVal bmcSlno As Object, ByVal bmcCnt As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM LAB_URINE_MICRO WHERE BMC_SLNO = @p0 AND BMC_CNT = @p1", bmcSlno, bmcCnt)
        End Function

        ''' <summary>How many special rights of the name (e.g. ALLOW_CANCEL_VISIT) and type the user holds in the module at the hospital.</summary>
        Public Function GetUserRightsCount(ByVal hospital As String, ByVal userCode As Object, ByVal userName As Object, ByVal moduleCode As String, ByVal rightType As String, ByVal rightName As String) As Integer
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM USER_SPECIAL_RIGHTS" &
                " WHERE MH_CODE = @p0 AND USER_CODE = @p1 AND MODULE_CODE = @p2 AND RIGHT_TYPE = @p3 AND RIGHT_NAME = @p4",
                hospital, CStr(userCode), moduleCode, rightType, rightName))
        End Function

        ''' <summary>How many tests the doctor chose to see in the right panel.</summary>
        Public Function SelecteLabResulsforRightPanel(ByVal doCode As String) As Integer
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM LAB_RIGHTPANEL_TEST WHERE DO_CODE = @p0", doCode))
        End Function

    End Class

End Namespace
