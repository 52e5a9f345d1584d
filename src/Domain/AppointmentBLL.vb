Namespace Cylaza.Mediware.CAS.Domain

    Public Class AppointmentBLL

        Public Sub Create(ByVal oValueAppointmentDto As AppointmentDto, ByVal value2 As Boolean, ByVal value3 As Boolean, ByVal oldValueAppointmentDto As AppointmentDto, ByVal value5 As String, ByVal value6 As String)
            Throw New NotImplementedException()
        End Sub

        Public Function CreateAppointment(ByVal oValueAppointment As AppointmentDto, ByVal slno As String) As AppointmentDto
            Throw New NotImplementedException()
        End Function

        Public Function GetAgentName(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAppointmentAsDt(ByVal sDoctors As String, ByVal ldHolidayDate As Date, ByVal ldHolidayDate2 As Date, ByVal hoCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAppointmentDetails(ByVal hoCode As Object, ByVal doCode As String, ByVal frDt As Date, ByVal toDt As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAppointmentForDoctor(ByVal hoCode As String, ByVal value2 As String, ByVal dAppDate As Date, ByVal value4 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAppointmentInfo(ByVal nAppBlockSlno As Long, ByVal appBKLhcode As String, ByVal slotSerial As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCancelledAppointment(ByVal apBkSlNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDocTokenSettings(ByVal sDoctors As String, ByVal hospital As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorConType(ByVal sNewAppDocCode As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorsLeaveFortheDay(ByVal sDoctors As String, ByVal ldHolidayDate As Object, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDrStandByappParam(ByVal sDoctors As String, ByVal hoCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetHospitalHolidays(ByVal hospital As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function getHospitalTimeFormatType() As String()
            Throw New NotImplementedException()
        End Function

        Public Function GetLastFourAdmissionDetl(ByVal ptNo As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetLastFourVisits(ByVal ptNo As String, ByVal value2 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetNonConsultingDays(ByVal sDoctors As String, ByVal hospital As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPendingProcedures(ByVal value1 As Object, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSheduleSlotDuration(ByVal slotSerial As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetSourceOfInformation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Retrieve(ByVal oCriteria As Criteria) As List(Of AppointmentDto)
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
