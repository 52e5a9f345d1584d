Namespace Cylaza.Mediware.CAS.Domain

    Public Class AccidentRegWoundCertificateBLL

        ''' <summary>The doctors that the criteria (given SQL on DOCTOR) find, as DoCode and DocName.</summary>
        Public Function GetDoctors(ByVal sCriteria As String) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE AS DoCode, DOC_NAME AS DocName FROM DOCTOR WHERE " & sCriteria & " ORDER BY DOC_NAME")
        End Function

        ''' <summary>The present-illness option data that the doctor saved for the visit under the option value.</summary>
        Public Function LoadOptionSelectData(ByVal pt_no As String, ByVal visitNo As String, ByVal doCode As String, ByVal optval As String) As PIoptionDataDto
            Dim dto As New PIoptionDataDto With {.PIoptData1 = "", .PIoptData2 = ""}
            Dim dt As DataTable = DataHelper.GetTable("SELECT PIC_DATA1, PIC_DATA2 FROM PI_OPTION_DATA WHERE PT_NO = @p0 AND VISIT_NO = @p1 AND DO_CODE = @p2 AND PIC_OPTVAL = @p3", pt_no, visitNo, doCode, optval)
            If dt.Rows.Count > 0 Then
                dto.PIoptData1 = Convert.ToString(dt.Rows(0)("PIC_DATA1"))
                dto.PIoptData2 = Convert.ToString(dt.Rows(0)("PIC_DATA2"))
            End If
            Return dto
        End Function

    End Class

End Namespace
