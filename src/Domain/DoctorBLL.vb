Namespace Cylaza.Mediware.CAS.Domain

    Public Class DoctorBLL

        Public Function CheckCasualtyDoctor(ByVal doCode As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function EMR_GetDepartment(ByVal sFilter As String, ByVal favourite As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function EMR_GetDepartmentHead(ByVal spcode As String, ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function EMR_GetSpeciality(ByVal dpcode As String, ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAllDepartment(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAllDepartmentListRefReq(ByVal sFilter As String, ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAllDoctorsfromSpeciality(ByVal doCode As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDatatable(ByVal lWhere As String, Optional ByVal hoCode As String = "", Optional ByVal vstType As String = "", Optional ByVal favourite As String = "") As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDeptDoctors(ByVal docode As String, Optional ByVal value2 As Object = Nothing, Optional ByVal value3 As String = "") As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDeptWiseAvailDoctors(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDeptWiseAvailDoctorsRefReq(ByVal sFilter As String, ByVal mhCode As String, ByVal refReqdate As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorHaveAppCession(ByVal sDoctors As String) As List(Of DoctorDto)
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorSignature(ByVal docode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorSignatureforInvst(ByVal docode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorSpeciality(ByVal doCode As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetHouseSurgeons(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetLaserTreatment(ByVal objcriteria As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetLaserTreatmentDetails(ByVal sDoctor As String, ByVal sPatientNo As String, ByVal visitno As String, ByVal hoCode As Object, ByVal opnKey As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMedicineTaken(ByVal sDoctor As String, ByVal sPatientNo As String, ByVal visitno As String, ByVal hoCode As Object, ByVal opnKey As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOpnKey(ByVal doCode As String, ByVal ptno As String, ByVal visitno As String, ByVal hoCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSideEffects(ByVal objcriteria As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTreatmentDetails(ByVal sDoctor As String, ByVal sPatientNo As String, ByVal visitno As String, ByVal hoCode As Object, ByVal opnKey As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetUserDefaultDoctor(ByVal userCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetUserWiseDoctors(ByVal userCode As String, ByVal sWord As String, ByVal multiHospitalCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Retrieve(ByVal objCriteria As Criteria) As List(Of DoctorDto)
            Throw New NotImplementedException()
        End Function

        Public Function RetrieveAsDt(ByVal objcriteria As Criteria, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
