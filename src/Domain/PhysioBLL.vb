Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Keeps no state between calls; each call reads one physiotherapy booking into a PhysioDTO.
    ''' </summary>
    Public Class PhysioBLL

        ''' <summary>The physiotherapy booking (PHYSIO_BOOKING) with the serial bkslno.</summary>
        Public Function GetAppoinmentDTO(ByVal bkslno As Long) As PhysioDTO
            ' Filters by PB_SLNO alone. The aliases (PatientNo, BookDate, FromTime and so on) are
            ' the column names handed to BookingRows.Fill, so renaming one changes what Fill
            ' receives; PTC_CONFIRM and PTC_MARK keep their table names.
            Return BookingRows.Fill(Of PhysioDTO)(DataHelper.GetTable("SELECT PT_NO AS PatientNo, PTC_PTNAME AS PatientName, PTD_DOB AS DOB, PTC_SEX AS Gender, " &
                "PTC_ADD1 AS Address1, PTC_EMAIL AS Email, PTC_MOBILE AS Mobile, DO_CODE AS DoCode, PBD_BOOKDATE AS BookDate, PBD_FROMTIME AS FromTime, " &
                "PBD_TOTIME AS ToTime, PTC_CONFIRM, PTC_MARK, PBD_ENTDATE AS EntryDate, PBD_EDITDATE AS EditDate, US_CODE AS UserCode " &
                "FROM PHYSIO_BOOKING WHERE PB_SLNO = @p0", bkslno))
        End Function

    End Class

End Namespace
