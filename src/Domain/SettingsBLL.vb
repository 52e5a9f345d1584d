Namespace Cylaza.Mediware.CAS.Domain

    Public Class SettingsBLL

        Public Function GetActiveLoginUsers(ByVal userCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBillCounter(ByVal value1 As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The blood groups whose name holds the word, by name.</summary>
        Public Function GetBloodGroup(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT BLOODGROUPCODE, BGRPNAME FROM BLOOD_GROUP WHERE BGRPNAME LIKE @p0 ORDER BY BGRPNAME", "%" & sWord & "%")
        End Function

        ''' <summary>The districts whose name holds the word, by name.</summary>
        Public Function GetDistrict(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT DISTRICTCODE, DISTRICT FROM DISTRICT WHERE DISTRICT LIKE @p0 ORDER BY DISTRICT", "%" & sWord & "%")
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

        ''' <summary>The insurance companies whose name holds the word, by name.</summary>
        Public Function GetInsurance(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT IN_CODE AS InsuranceCode, INC_DESC AS InsuranceName FROM INSURANCE WHERE INC_DESC LIKE @p0 ORDER BY INC_DESC", "%" & sWord & "%")
        End Function

        ''' <summary>The insurance organisations (ORG_INSURANCE 'Y') whose name holds the word, by name.</summary>
        Public Function GetInsuranceOrganisation(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT ORGANISATIONCODE, ORGANISATION FROM ORGANISATION WHERE ORG_INSURANCE = 'Y' AND ORGANISATION LIKE @p0 ORDER BY ORGANISATION", "%" & sWord & "%")
        End Function

        Public Function GetMandatoryFieldsForModule(ByVal value1 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetMarkedDoctors(ByVal userCode As Object, ByVal hoCode As Object, ByVal value3 As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' The nationalities whose name holds the word, by name; status "T" keeps the active ones
        ''' only, and a nation code keeps that nation only.
        ''' </summary>
        Public Function GetNationality(ByVal sWord As String, ByVal sStatus As String, ByVal nC_Code As String) As DataTable
            Return DataHelper.GetTable("SELECT NC_CODE, NCC_NATION FROM NATIONALITY WHERE NCC_NATION LIKE @p0" &
                If(sStatus = "T", " AND NCC_STATUS = 'Y'", "") & If(String.IsNullOrEmpty(nC_Code), "", " AND NC_CODE = @p1") &
                " ORDER BY NCC_NATION", "%" & sWord & "%", nC_Code)
        End Function

        ''' <summary>The organisations whose name holds the word, by name.</summary>
        Public Function GetOrganisation(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT ORGANISATIONCODE AS OrganisationCode, ORGANISATION AS Organisation FROM ORGANISATION WHERE ORGANISATION LIKE @p0 ORDER BY ORGANISATION", "%" & sWord & "%")
        End Function

        ''' <summary>The policies whose name holds the word, of the insurance company when one is given.</summary>
        Public Function GetPolicyMaster(ByVal sWord As String, ByVal inscode As String) As DataTable
            Return DataHelper.GetTable("SELECT POLICYCODE AS PolicyCode, POLICYNAME AS PolicyName FROM POLICY WHERE POLICYNAME LIKE @p0" &
                If(String.IsNullOrEmpty(inscode), "", " AND IN_CODE = @p1") & " ORDER BY POLICYNAME", "%" & sWord & "%", inscode)
        End Function

        ''' <summary>The cities whose name holds the word, by name; status "T" keeps the active ones only.</summary>
        Public Function GetRegion(ByVal sWord As String, ByVal sStatus As String) As DataTable
            Return DataHelper.GetTable("SELECT RG_CODE, RGC_DESC FROM REGION WHERE RGC_DESC LIKE @p0" &
                If(sStatus = "T", " AND RGC_STATUS = 'Y'", "") & " ORDER BY RGC_DESC", "%" & sWord & "%")
        End Function

        ''' <summary>The relationships whose name holds the word, in the order given (by name when none is).</summary>
        Public Function GetRelations(ByVal sWord As String, ByVal orderby As String) As DataTable
            Return DataHelper.GetTable("SELECT RELATIONCODE, RELATIONSHIP FROM RELATION WHERE RELATIONSHIP LIKE @p0 ORDER BY " &
                If(String.IsNullOrEmpty(orderby), "RELATIONSHIP", orderby), "%" & sWord & "%")
        End Function

        ''' <summary>
        ''' The religions whose name holds the word, in the order given (by name when none is);
        ''' status "T" keeps the active ones only.
        ''' </summary>
        Public Function GetReligion(ByVal sWord As String, ByVal sStatus As String, ByVal orderby As String) As DataTable
            Return DataHelper.GetTable("SELECT RELIGIONCODE, RELIGION FROM RELIGION WHERE RELIGION LIKE @p0" &
                If(sStatus = "T", " AND RELIGIONSTATUS = 'Y'", "") & " ORDER BY " &
                If(String.IsNullOrEmpty(orderby), "RELIGION", orderby), "%" & sWord & "%")
        End Function

        ''' <summary>The schemes whose name holds the word, by name.</summary>
        Public Function GetScheme(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT SCHEMECODE, SCHEMENAME FROM SCHEME WHERE SCHEMENAME LIKE @p0 ORDER BY SCHEMENAME", "%" & sWord & "%")
        End Function

        ''' <summary>The sources of information whose name holds the word, by name.</summary>
        Public Function GetSourceofInformation(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT SORCEINFOCODE AS SorceInfoCode, SORCEINFORMATION AS SorceInformation FROM SOURCE_INFORMATION WHERE SORCEINFORMATION LIKE @p0 ORDER BY SORCEINFORMATION", "%" & sWord & "%")
        End Function

        ''' <summary>
        ''' The states whose name holds the word, by name; status "T" keeps the active ones only,
        ''' and a nation code keeps the states of that nation.
        ''' </summary>
        Public Function GetState(ByVal sWord As String, ByVal sStatus As String, ByVal nC_CODE As String) As DataTable
            Return DataHelper.GetTable("SELECT ST_CODE, ST_DESC, NC_CODE FROM STATE WHERE ST_DESC LIKE @p0" &
                If(sStatus = "T", " AND STC_STATUS = 'Y'", "") & If(String.IsNullOrEmpty(nC_CODE), "", " AND NC_CODE = @p1") &
                " ORDER BY ST_DESC", "%" & sWord & "%", nC_CODE)
        End Function

        ''' <summary>The TPAs whose name holds the word, with the name and code of their scheme, by name.</summary>
        Public Function GetTPA(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT T.TP_CODE AS TPACode, T.TPA_NAME AS TPAName, S.SCHEMENAME AS SCHEME, T.TPASCHEMECODE AS TPASchemeCode" &
                " FROM TPA T LEFT JOIN SCHEME S ON S.SCHEMECODE = T.TPASCHEMECODE WHERE T.TPA_NAME LIKE @p0 ORDER BY T.TPA_NAME", "%" & sWord & "%")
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
