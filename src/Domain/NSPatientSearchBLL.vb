Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSPatientSearchBLL

        ''' <summary>The salutations whose alias holds the word, in their order.</summary>
        Public Function GetSalutaionList(ByVal userCode As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT SA_CODE AS salcode, SAC_ALIAS AS Salname FROM SALUTATION WHERE SAC_ALIAS LIKE @p0 ORDER BY SAN_ORDER, SAC_ALIAS", "%" & sWord & "%")
        End Function

        ''' <summary>The patient's last visit: its doctor (LASTVISITDOCTOR) and date (dd/mm/yyyy).</summary>
        Public Function GetVisitDoctorName(ByVal pt_no As String) As DataTable
            Return DataHelper.GetTable("SELECT A.DOC_NAME AS LASTVISITDOCTOR, TO_CHAR(V.VSD_DATE, 'DD/MM/YYYY') AS VSD_DATE FROM VISIT V LEFT JOIN DOCTOR A ON A.DO_CODE = V.DO_CODE" &
                " WHERE V.PT_NO = @p0 ORDER BY V.VSD_DATE DESC, V.VS_SLNO DESC LIMIT 1", pt_no)
        End Function

    End Class

End Namespace
