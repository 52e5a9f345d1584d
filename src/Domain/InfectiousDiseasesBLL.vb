Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Both queries join each PATIENT_INFECTION row to its INFECTIOUS_DISEASE by DS_CODE; appending
    ''' "" to the patient number turns Nothing into an empty string.
    ''' </summary>
    Public Class InfectiousDiseasesBLL

        ''' <summary>
        ''' A disease is current while its release date is null or not yet past SYSDATE; DISTINCT
        ''' gives one row per type, so two contagious diseases yield a single CN row.
        ''' </summary>
        Public Function GetPatientInfectedDiseaseTypes(ByVal ptNo As String) As DataTable
            ' The kinds (CN contagious, VL vulnerable) of the patient's current infectious diseases.
            Return DataHelper.GetTable("SELECT DISTINCT D.DSC_TYPE AS DisType FROM PATIENT_INFECTION P JOIN INFECTIOUS_DISEASE D ON D.DS_CODE = P.DS_CODE " &
                "WHERE P.PT_NO = @p0 AND (P.PTD_RELEASEDATE IS NULL OR P.PTD_RELEASEDATE >= SYSDATE)", ptNo & "")
        End Function

        ''' <summary>
        ''' The dates come back as DD/MM/YYYY text, so the ordering uses the raw start date in SQL
        ''' rather than those strings.
        ''' </summary>
        Public Function GetPatInfectiousDiseaseList(ByVal ptno As String, ByVal value2 As String, ByVal value3 As String) As DataTable
            ' The patient's infectious diseases, latest first.
            Return DataHelper.GetTable("SELECT P.PT_NO AS PTNO, D.DSC_DESC AS DsDesc, D.DSC_TYPE AS DsType, TO_CHAR(P.PTD_STARTDATE, 'DD/MM/YYYY') AS PtdStartDate, " &
                "TO_CHAR(P.PTD_RELEASEDATE, 'DD/MM/YYYY') AS PtdReleaseDate, P.PTC_REMARKS AS Remarks FROM PATIENT_INFECTION P JOIN INFECTIOUS_DISEASE D ON D.DS_CODE = P.DS_CODE " &
                "WHERE P.PT_NO = @p0 ORDER BY P.PTD_STARTDATE DESC", ptno & "")
        End Function

    End Class

End Namespace
