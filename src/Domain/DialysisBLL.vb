Namespace Cylaza.Mediware.CAS.Domain

    Public Class DialysisBLL

        ''' <summary>The dialysis booking (DIALYSIS_BOOKING) with the serial bkslno.</summary>
        Public Function GetAppoinmentDTO(ByVal bkslno As Long) As DialAppoinment
            Return BookingRows.Fill(Of DialAppoinment)(DataHelper.GetTable("SELECT DV_SLNO, PT_NO, DBC_PTNAME, DBD_PTDOB, DBC_PTSEX, DBC_PTADD1, DBC_PTEMAIL, DBC_PTMOBILE, " &
                "TO_CHAR(DBD_BOOKDATE, 'DD/MM/YYYY') AS DBD_BOOKDATE, DBD_BOOKFRMTIME, DBD_BOOKTOTIME, DBC_CONFIRM, DBC_MARK, DBD_ENTDATE, DBD_EDITDATE " &
                "FROM DIALYSIS_BOOKING WHERE DB_SLNO = @p0", bkslno))
        End Function

        ''' <summary>
        ''' The patient's diagnoses (IP, OP and discharge, PDC_TYPE): those of the admission ipNo and
        ''' those of no admission; all of them when ipNo is empty. Newest first.
        ''' </summary>
        Public Shared Function GetDiagnosis(ByVal ptNo As String, ByVal ipNo As String) As DataTable
            Return DataHelper.GetTable("SELECT D.DOC_NAME AS DOCNAME, P.PDC_DIAGNOSIS AS DIAGNOSIS, P.ICD_CODE, P.PDN_STATUS AS STATUS, P.PDD_DATE AS DiagDate, P.PDC_TYPE AS ""Type"" " &
                "FROM PATIENT_DIAGNOSIS P LEFT JOIN DOCTOR D ON D.DO_CODE = P.DO_CODE " &
                "WHERE P.PT_NO = @p0 AND (NVL(@p1, '') = '' OR P.IP_NO IS NULL OR P.IP_NO = @p1) ORDER BY P.PDD_DATE DESC", ptNo, ipNo)
        End Function

        ''' <summary>The dialysis visit dV_SLNO (DIALYSIS_VISIT) with its doctor; sFilter, when given, is a further condition on it.</summary>
        Public Function GetDialysisVisits(ByVal dV_SLNO As Object, ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM DIALYSIS_VISIT WHERE DV_SLNO = @p0" & If(Trim(sFilter & "") = "", "", " AND " & sFilter), dV_SLNO)
        End Function

        ''' <summary>Outlets whose code is sFilter or whose name holds it, of the types listed in value2 ("N", "O,C"...) when given.</summary>
        Public Function GetOutlets(ByVal sFilter As String, ByVal value2 As String) As DataTable
            Dim values As New List(Of Object) From {If(sFilter, "").Trim(), "%" & If(sFilter, "").Trim().ToUpper() & "%"}
            Dim sql As String = "SELECT OU_CODE, OUC_DESC, OUC_TYPE FROM OUTLET WHERE (OU_CODE = @p0 OR UPPER(OUC_DESC) LIKE @p1)"
            If Not String.IsNullOrEmpty(value2) Then
                Dim marks As New List(Of String)
                For Each t As String In value2.Split(","c)
                    values.Add(t.Trim())
                    marks.Add("@p" & (values.Count - 1))
                Next
                sql &= " AND OUC_TYPE IN (" & String.Join(", ", marks) & ")"
            End If
            Return DataHelper.GetTable(sql & " ORDER BY OUC_DESC", values.ToArray())
        End Function

    End Class

End Namespace
