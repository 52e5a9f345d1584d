Namespace Cylaza.Mediware.CAS.Domain

    Public Class CssdBLL

        Public Sub CancelCSSDAppoinment(ByVal objCSSDbookingSaveDtoOld As CSSDbookingSaveDto)
            Throw New NotImplementedException()
        End Sub

        Public Function GetAppoinmentDTO(ByVal bkslno As Long) As RadiologyDTO
            Throw New NotImplementedException()
        End Function

        Public Function GetAppointmentDetailsDto(ByVal nAppBlockSlno As Long) As CSSDbookingSaveDto
            Throw New NotImplementedException()
        End Function

        Public Function GetCSSDBatchno(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCssdKitsForIssue(ByVal value1 As String, ByVal outletCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetKitforOutlets(ByVal outlet As String, ByVal hoCode As String, ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMachinesWithScheduleTimes(ByVal value1 As String, ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOutlets(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRecalledKitsfromCSSD(ByVal value1 As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRemarks(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetStaff(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Sub SaveCSSDbooking(ByVal objCSSDbookingSaveDto As CSSDbookingSaveDto, ByVal value2 As String)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
