Namespace Cylaza.Mediware.CAS.Domain

    Public Class OpConsultBLL

        Public Function DeleteInsClaimForm(ByVal ptno As String, ByVal visitNo As String, ByVal fileid As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function EMR_LoadTreatment_Sum(ByVal pt_no As String, ByVal doCode As String, ByVal opn_key As String, ByVal multiVitals As String, ByVal visitSlNo As String, ByVal exmSum As String, ByVal hIDEPRESCRIPTION As String, ByVal visitDate As String, ByVal eX As String, ByVal hospId As String, ByVal from As String, ByVal visitSlno2 As String, ByVal mode As String, ByVal value14 As String, ByVal cmodule As String, ByVal prescCapital As String) As Object
            Throw New NotImplementedException()
        End Function

        ''' <summary>Sets the medico-legal case flag (VISIT.VSC_MLC) of the patient's visit: "S" when the visit was found, "F" when not.</summary>
        Public Function EMR_UpdateMLC(ByVal pTNO As String, ByVal vSCSLNO As String, ByVal mLCFLAG As String) As String
            Dim n As Integer = DataHelper.Execute("UPDATE VISIT SET VSC_MLC = @p0 WHERE PT_NO = @p1 AND VS_SLNO = @p2", mLCFLAG, pTNO, vSCSLNO)
            Return If(n > 0, "S", "F")
        End Function

        ''' <summary>The admission history templates whose name holds sWord.</summary>
        Public Function GetAdmissionHistoryTemplate(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT ADMHIST_NAME, ADMHIST_ISOLATION, ADMHIST_VITALSIGNS, ADMHIST_DIET, ADMHIST_ACTIVITY FROM ADMISSION_HISTORY_TEMPLATE " &
                "WHERE UPPER(ADMHIST_NAME) LIKE @p0 ORDER BY ADMHIST_NAME", "%" & (sWord & "").ToUpper() & "%")
        End Function

        Public Function GetInsClaimFormList(ByVal patientNo As String, ByVal visitNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOpConsultation(ByVal visitNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal value4 As String) As OpConsultDto
            Throw New NotImplementedException()
        End Function

        Public Function GetPatientAppointmentNotes(ByVal ptno As String, ByVal dt As Date, ByVal bkslno As Double) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetReferenceDetails(ByVal ptno As String, ByVal visitNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
