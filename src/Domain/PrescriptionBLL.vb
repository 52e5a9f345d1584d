Namespace Cylaza.Mediware.CAS.Domain

    Public Class PrescriptionBLL

        Public Function GetPrescriptionTemplate(ByVal value1 As String, ByVal mhCode As String, ByVal doCode As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTotalMedCount(ByVal nFreqCode As Integer, ByVal nDosage As Double, ByVal sUnitCode As String, ByVal nPeriod As Double, ByVal speriodType As String, ByVal sItemCode As String, ByVal sGenCode As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function LoadERInfusions(ByVal nOpnKey As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadERMedications(ByVal nOpnKey As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function PrescriptionTemplateAll(ByVal pt_no As String, ByVal tempCode As String, ByVal doCode As String, ByVal sWord As String, ByVal genericCode As Object, ByVal pharmacyCode As Object, ByVal consultType As Object, ByVal allergyDisp As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
