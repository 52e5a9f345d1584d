Namespace Cylaza.Mediware.CAS.Domain

    Public Class LabResultBLL

        Public Function FavouriteProcResult(ByVal doCode As String, ByVal pt_no As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDifferentialCountResult(ByVal value1 As Object, ByVal value2 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetFormatedFormResult(ByVal value1 As Object, ByVal value2 As String, ByVal value3 As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetFreeFormResult(ByVal value1 As Object, ByVal value2 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetGlucoseToleranceTest(ByVal value1 As Object, ByVal value2 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetHistopathology(ByVal value1 As Object, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function getLabResultAlertCount(ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetLabResults(ByVal pT_NO As String, ByVal m_datStrtDte As Date, ByVal m_datEndDte As Date, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String, ByVal value7 As String, ByVal value8 As String, ByVal value9 As String, ByVal value10 As Integer, ByVal value11 As String, ByVal value12 As Integer, ByVal value13 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMicrobiology(ByVal value1 As Object, ByVal value2 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetNormalValue(ByVal value1 As Object, ByVal value2 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetSemenAnalysis(ByVal value1 As Object, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetStoolTestResult(ByVal value1 As Object, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetUrineMicroResult(ByVal value1 As Object, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>How many special rights of the name (e.g. ALLOW_CANCEL_VISIT) and type the user holds in the module at the hospital.</summary>
        Public Function GetUserRightsCount(ByVal hospital As String, ByVal userCode As Object, ByVal userName As Object, ByVal moduleCode As String, ByVal rightType As String, ByVal rightName As String) As Integer
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM USER_SPECIAL_RIGHTS" &
                " WHERE MH_CODE = @p0 AND USER_CODE = @p1 AND MODULE_CODE = @p2 AND RIGHT_TYPE = @p3 AND RIGHT_NAME = @p4",
                hospital, CStr(userCode), moduleCode, rightType, rightName))
        End Function

        Public Function SelecteLabResulsforRightPanel(ByVal value1 As String) As Integer
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
