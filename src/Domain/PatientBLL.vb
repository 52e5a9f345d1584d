Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientBLL

        ''' <summary>The assessment/plan entries of an admission, of one type when ednType is given, oldest first.</summary>
        Public Function GetAssesmentPlan(ByVal ipNo As String, ByVal ednType As String) As DataTable
            Return DataHelper.GetTable("SELECT EDN_SLNO, ICC_DATA, EDC_DESC, ICD_ENTDATE FROM IP_ASSESSMENT_PLAN WHERE IP_NO = @p0 AND (NVL(@p1, '') = '' OR EDN_TYPE = @p1) ORDER BY ICD_ENTDATE, EDN_SLNO", ipNo, ednType)
        End Function

        ''' <summary>The remarks that doctors wrote on the patient (DOC_PATIENT_REMARKS), newest first; docode, when given, keeps that doctor's.</summary>
        Public Function GetDocWisePatientRemarks(ByVal ptNo As String, ByVal docode As String) As DataTable
            Return DataHelper.GetTable("SELECT R.PT_NO, R.DO_CODE, R.DRD_DATE, R.DRC_REMARKS, D.DOC_NAME FROM DOC_PATIENT_REMARKS R LEFT JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE " &
                "WHERE R.PT_NO = @p0 AND (@p1 = '' OR R.DO_CODE = @p1) ORDER BY R.DRD_DATE DESC", ptNo, If(docode, ""))
        End Function

        ''' <summary>The patient ptNo (PATIENT), the photo also as PatientPhoto and the salutation as PTC_TITLE.</summary>
        Public Function GetPatientById(ByVal ptNo As String, Optional ByVal value2 As String = "", Optional ByVal visitNo As String = "", Optional ByVal value4 As String = "", Optional ByVal value5 As String = "") As DataTable
            Return DataHelper.GetTable("SELECT P.*, P.PTC_PHOTO AS PatientPhoto, S.SAC_ALIAS AS PTC_TITLE FROM PATIENT P LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE WHERE P.PT_NO = @p0", ptNo)
        End Function

        ''' <summary>
        ''' One page (20 cards, indexNo counting from 1) of the patients that the filter (given SQL on
        ''' PATIENT A) finds, by name.
        ''' </summary>
        Public Function GetPatientCardListDt(ByVal sFilter1 As String, ByVal indexNo As Integer) As DataTable
            Const PageSize As Integer = 20
            If indexNo < 1 Then indexNo = 1
            Return DataHelper.GetTable("SELECT A.PT_NO AS PtNo, A.PTC_PTNAME AS PtFullName, A.PTC_PHOTO AS PtPhoto, TO_CHAR(A.PTD_DOB, 'DD/MM/YYYY') AS ptdob, A.PTC_SEX AS PtGender, A.PTN_YEARAGE AS PtAge, " &
                "A.PTC_MOBILE AS PtMobile, A.PTC_EMAIL AS PtEmail, A.PTC_ADD1 AS PtAddress1, A.PTC_ADD2 AS PtAddress2, A.PTC_ADD3 AS PtAddress3, A.PTC_ADD4 AS PtAddress4 " &
                "FROM PATIENT A WHERE (" & sFilter1 & ") ORDER BY A.PTC_PTNAME, A.PT_NO LIMIT " & PageSize & " OFFSET " & ((indexNo - 1) * PageSize))
        End Function

        ''' <summary>
        ''' The external admission request of the visit by the doctor (VSC_EXTADMN R referred, A
        ''' admitted, D discharged; none when never asked or cancelled), with the referral doctor,
        ''' his department and hospital.
        ''' </summary>
        Public Function GetPatientExternalAdmit(ByVal visitNo As String, ByVal docCode As String) As DataTable
            Return DataHelper.GetTable("SELECT R.RDC_NAME AS DOC_NAME, R.RDC_DEPARTMENT AS DPC_DESC, H.RHC_DESC, V.VSD_EXTADMREQDATE, V.VSC_EXTREFDOCODE, V.VSC_EXTADMN" &
                " FROM VISIT V LEFT JOIN REF_DOCTOR R ON R.RD_CODE = V.VSC_EXTREFDOCODE LEFT JOIN REF_HOSPITAL H ON H.RH_CODE = R.RH_CODE" &
                " WHERE V.VS_SLNO = @p0 AND V.DO_CODE = @p1 AND V.VSC_EXTADMN IS NOT NULL AND V.VSC_EXTADMN <> 'C'", visitNo, docCode)
        End Function

        ''' <summary>The records merged with (related to) the patient, with their names; sCancel "N" keeps the ones not cancelled.</summary>
        Public Function GetPatientRelations(ByVal sPatiantno As String, ByVal sCancel As String) As DataTable
            Return DataHelper.GetTable("SELECT R.PTC_SUBPTNO, P.PTC_PTNAME, R.PTC_RELATION FROM PATIENT_RELATION R LEFT JOIN PATIENT P ON P.PT_NO = R.PTC_SUBPTNO" &
                " WHERE R.PT_NO = @p0 AND R.PRC_CANCEL = @p1 ORDER BY R.PTC_SUBPTNO", sPatiantno, sCancel)
        End Function

        ''' <summary>The expected discharge date (IPD_PREDISDATE) of the patient's in-patient stay visitNo.</summary>
        Public Function LoadApproxDisDate(ByVal ptNo As String, ByVal visitNo As String) As DataTable
            Return DataHelper.GetTable("SELECT IP_NO, IPD_PREDISDATE FROM IPADMISS WHERE PT_NO = @p0 AND IP_NO = @p1", ptNo, visitNo)
        End Function

        ''' <summary>Cancels the external admission request of the visit by the doctor (VSC_EXTADMN C).</summary>
        Public Sub PatientExternalAdmitCancel(ByVal visitNo As String, ByVal docCode As String)
            DataHelper.Execute("UPDATE VISIT SET VSC_EXTADMN = 'C' WHERE VS_SLNO = @p0 AND DO_CODE = @p1", visitNo, docCode)
        End Sub

        ''' <summary>Releases the user's hold on patients at the hospital (on the one patient when one is given).</summary>
        Public Sub RemoveFlagPatientInfoAccess(ByVal userCode As Object, ByVal hoCode As Object, ByVal ptNo As String)
            DataHelper.Execute("DELETE FROM PATIENT_INFO_ACCESS WHERE US_CODE = @p0 AND MH_CODE = @p1" &
                If(String.IsNullOrEmpty(ptNo), "", " AND PT_NO = @p2"), userCode, hoCode, ptNo)
        End Sub

    End Class

End Namespace
