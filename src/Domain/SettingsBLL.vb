Namespace Cylaza.Mediware.CAS.Domain

    Public Class SettingsBLL

        Public Function GetActiveLoginUsers(ByVal userCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBillCounter(ByVal value1 As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBloodGroup(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDistrict(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorNKASettings(ByVal doCode As Object) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorSettings(ByVal doCode As String) As DoctorSettingsDto
            Throw New NotImplementedException()
        End Function

        Public Function GetExternalReferenceDetails(ByVal visitNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' The settings of the hospital, from its row of HOSPITAL_SETTINGS: each column fills the
        ''' property of HospitalSettingsDto that has its name.
        ''' </summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim settings As New HospitalSettingsDto
            Dim dt As DataTable = DataHelper.GetTable("SELECT * FROM HOSPITAL_SETTINGS ORDER BY HS_SLNO LIMIT 1")
            If dt.Rows.Count = 0 Then Return settings
            For Each col As DataColumn In dt.Columns
                Dim prop = GetType(HospitalSettingsDto).GetProperty(col.ColumnName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                If prop IsNot Nothing AndAlso Not IsDBNull(dt.Rows(0)(col)) Then
                    Dim value As Object = dt.Rows(0)(col)
                    If prop.PropertyType.IsEnum Then
                        prop.SetValue(settings, [Enum].ToObject(prop.PropertyType, value))
                    Else
                        prop.SetValue(settings, Convert.ChangeType(value, prop.PropertyType))
                    End If
                End If
            Next
            Return settings
        End Function

        Public Function GetInsurance(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsuranceOrganisation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMandatoryFieldsForModule(ByVal value1 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetMarkedDoctors(ByVal userCode As Object, ByVal hoCode As Object, ByVal value3 As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNationality(ByVal sWord As String, ByVal value2 As String, ByVal nC_Code As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOrganisation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPolicyMaster(ByVal sWord As String, ByVal inscode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRegion(ByVal sWord As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRelations(ByVal sWord As String, ByVal orderby As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetReligion(ByVal sWord As String, ByVal value2 As String, ByVal orderby As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetScheme(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSourceofInformation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetState(ByVal sWord As String, ByVal value2 As String, ByVal nC_CODE As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTPA(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadChatHistory(ByVal userCode As String, ByVal mhCode As String, ByVal value3 As Long, ByVal value4 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadOfflineChat(ByVal userCode As String, ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function SaveChatHistory(ByVal objDto As List(Of ElliderChat)) As String
            Throw New NotImplementedException()
        End Function

        Public Function SaveChatSettings(ByVal value1 As String, ByVal value2 As String, ByVal value3 As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
