Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhysiotherapyBLL

        Public Function GetPhysiodetailsofpatient(ByVal pT_NO As String, ByVal dVisitDate As Date, ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>"P" when the doctor is a physiotherapist (DOCTOR.DOC_PHYSIO Y), else "".</summary>
        Public Function GetPhysioDocType(ByVal doCode As String) As String
            Return If(CStr(DataHelper.GetScalar("SELECT DOC_PHYSIO FROM DOCTOR WHERE DO_CODE = @p0", doCode) & "") = "Y", "P", "")
        End Function

        Public Function GetPhysioTherapyDiagnosis(ByVal physioCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPhysioTherapyEquipments() As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPhysioTherapyProcedures(ByVal physioCode As String, ByVal doDate As Date, ByVal psnNo As Object, ByVal sWord As String, ByVal pt_No As String, ByVal oPIP As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Physiotherapy(ByVal physioCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' The active physiotherapists whose name holds the word, by name; with a user, the
        ''' physiotherapists that user works for (USER_DOCTOR).
        ''' </summary>
        Public Function PhysioTherapyDoctors(Optional ByVal sWord As String = "", Optional ByVal sUsercode As String = "") As DataTable
            Return DataHelper.GetTable("SELECT A.DO_CODE, A.DOC_NAME FROM DOCTOR A WHERE A.DOC_STATUS = 'Y' AND A.DOC_PHYSIO = 'Y' AND A.DOC_NAME LIKE @p0" &
                If(String.IsNullOrEmpty(sUsercode), "", " AND EXISTS (SELECT 1 FROM USER_DOCTOR U WHERE U.DO_CODE = A.DO_CODE AND U.US_CODE = @p1)") &
                " ORDER BY A.DOC_NAME", "%" & sWord & "%", sUsercode)
        End Function

        Public Function PhysiotherapyPendingList(ByVal doCode As String, ByVal value2 As String, ByVal value3 As String, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String, ByVal value7 As Object, ByVal today As Date, ByVal value9 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function PhysioTherapyResult(ByVal physioCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
