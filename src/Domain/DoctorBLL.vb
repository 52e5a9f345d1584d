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

        ''' <summary>The doctors among sDoctors (a comma list) that have token sessions, by name.</summary>
        Public Function GetDoctorHaveAppCession(ByVal sDoctors As String) As List(Of DoctorDto)
            Return ToDoctors(DataHelper.GetTable("SELECT A.DO_CODE, A.DOC_NAME, NVL(S.SPC_DESC, '') AS SPC_DESC FROM DOCTOR A LEFT JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE" &
                " WHERE FIND_IN_SET(A.DO_CODE, @p0) > 0 AND EXISTS (SELECT 1 FROM DOCTOR_SESSION T WHERE T.DO_CODE = A.DO_CODE)" &
                " ORDER BY A.DOC_NAME", AppointmentBLL.CodeList(sDoctors)))
        End Function

        Private Shared Function ToDoctors(ByVal dt As DataTable) As List(Of DoctorDto)
            Dim list As New List(Of DoctorDto)
            For Each r As DataRow In dt.Rows
                list.Add(New DoctorDto With {.DoCode = r("DO_CODE").ToString(), .DocName = r("DOC_NAME").ToString(), .Speciality = r("SPC_DESC").ToString()})
            Next
            Return list
        End Function

        ''' <summary>The column of a DoctorDto field (or a column named as it is) for Criteria.</summary>
        Private Shared Function ColumnOf(ByVal sField As String) As String
            Select Case sField.ToUpper()
                Case "DOCODE", "DO_CODE" : Return "A.DO_CODE"
                Case "DOCNAME", "DOC_NAME" : Return "A.DOC_NAME"
                Case "SPECIALITY" : Return "S.SPC_DESC"
                Case Else : Return sField
            End Select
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

        ''' <summary>The doctors that the criteria select (fields DoCode, DocName, Speciality or columns of DOCTOR A), by name.</summary>
        Public Function Retrieve(ByVal objCriteria As Criteria) As List(Of DoctorDto)
            Dim values As New List(Of Object)
            Dim where As String = objCriteria.ToSql(AddressOf ColumnOf, values)
            Return ToDoctors(DataHelper.GetTable("SELECT A.DO_CODE, A.DOC_NAME, NVL(S.SPC_DESC, '') AS SPC_DESC FROM DOCTOR A LEFT JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE" &
                If(where.Trim() = "", "", " WHERE " & where) & " ORDER BY A.DOC_NAME", values.ToArray()))
        End Function

        Public Function RetrieveAsDt(ByVal objcriteria As Criteria, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
