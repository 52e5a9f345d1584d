Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPSurgeryRequestBLL

        Public Function GetAnaesType(ByVal searchVal As String) As DataTable
            Return DataHelper.GetTable("SELECT AN_CODE, ANC_DESC, ANC_ANESTHETIST_REQD FROM ANAESTHESIA_TYPE WHERE UPPER(ANC_DESC) LIKE @p0 ORDER BY ANC_DESC", SqlText.LikeWord(searchVal))
        End Function

        ''' <summary>
        ''' The active doctors of the hospital whose name holds searchVal, with the type of their
        ''' speciality (SPC_TYPE: S surgeon, A anaesthetist): every doctor for docType S, else those
        ''' of the type docType.
        ''' </summary>
        Public Function GetDoctorsList(ByVal docType As String, ByVal searchVal As String, ByVal hoCode As Object) As DataTable
            Return DataHelper.GetTable("SELECT D.DO_CODE, D.DOC_NAME, NVL(S.SPC_TYPE, '') AS SPC_TYPE FROM DOCTOR D LEFT JOIN SPECIALITY S ON S.SP_CODE = D.SP_CODE " &
                "WHERE NVL(D.DOC_STATUS, 'Y') = 'Y' AND UPPER(D.DOC_NAME) LIKE @p0 AND (@p1 = 'S' OR S.SPC_TYPE = @p1) " &
                "AND EXISTS (SELECT 1 FROM VW_DOCTOR V WHERE V.DO_CODE = D.DO_CODE AND V.MH_CODE = @p2) ORDER BY D.DOC_NAME",
                SqlText.LikeWord(searchVal), SqlText.Str(docType), SqlText.Str(hoCode))
        End Function

        ''' <summary>
        ''' The surgeries (of the type, when given; of the hospital or of all hospitals; only those
        ''' the doctor does, when docRead) whose name, alias or e-claim code holds surgery.
        ''' </summary>
        Public Function GetSurgeryNameByType(ByVal value1 As String, ByVal surgery As String, ByVal hoCode As String, ByVal docRead As Boolean, ByVal docCode As String) As DataTable
            Dim sql As String = "SELECT S.SR_CODE, S.SRC_DESC, S.SRC_ALIAS, S.SRN_HOURS, S.SRC_ECLAIMCODE, S.ST_CODE FROM SURGERY S " &
                "WHERE (@p0 = '' OR S.ST_CODE = @p0) AND (NVL(S.MH_CODE, '') = '' OR S.MH_CODE = @p1) " &
                "AND (UPPER(S.SRC_DESC) LIKE @p2 OR UPPER(S.SRC_ALIAS) LIKE @p2 OR UPPER(S.SRC_ECLAIMCODE) LIKE @p2)"
            If docRead Then sql &= " AND EXISTS (SELECT 1 FROM SURGERY_DOCTOR X WHERE X.SR_CODE = S.SR_CODE AND X.DO_CODE = @p3)"
            Return DataHelper.GetTable(sql & " ORDER BY S.SRC_DESC", SqlText.Str(value1), SqlText.Str(hoCode), SqlText.LikeWord(surgery), SqlText.Str(docCode))
        End Function

        Public Function GetSurgeryType(ByVal searchVal As String) As DataTable
            Return DataHelper.GetTable("SELECT ST_CODE, STC_DESC FROM SURGERY_TYPE WHERE UPPER(STC_DESC) LIKE @p0 ORDER BY STC_DESC", SqlText.LikeWord(searchVal))
        End Function

    End Class

End Namespace
