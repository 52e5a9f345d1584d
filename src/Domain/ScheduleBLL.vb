Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Holds no state: its one method reads the matching schedules once, then expands them day by
    ''' day in memory.
    ''' </summary>
    Public Class ScheduleBLL

        ''' <summary>
        ''' The slot schedules of the doctors (a comma list) on each date from fromDate to toDate at the
        ''' hospital (any hospital when it is empty): a row per date and schedule that holds on that
        ''' date, its times on that date (a schedule without a break gets an empty one at its start).
        ''' </summary>
        Public Function GetScheduleForDoctor(ByVal sDoctors As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal hospital As String) As DataTable
            ' The SQL keeps only schedules whose date range overlaps the whole span. Its upper
            ' bound is toDate plus one day with a strict less-than, so a schedule starting on
            ' toDate itself still comes back. Doctor codes are matched with FIND_IN_SET against
            ' the list built by AppointmentBLL.CodeList.
            Dim dtSch As DataTable = DataHelper.GetTable("SELECT S.SCH_CODE, S.DO_CODE, D.DOC_NAME, NVL(P.SPC_DESC, '') AS SPC_DESC, S.SCH_TITLE, S.SCH_DAYS," &
                " S.SCH_FROMDATE, S.SCH_TODATE, S.SCH_FROMTIME, S.SCH_TOTIME, S.SCH_SLOTDURATION, S.SCH_BREAKSTART, S.SCH_BREAKEND," &
                " NVL(S.OPDC_CODE, '') AS OPDC_CODE, O.OPDC_SHORT, O.OPDC_DESC" &
                " FROM DOCTOR_SCHEDULE S JOIN DOCTOR D ON D.DO_CODE = S.DO_CODE LEFT JOIN SPECIALITY P ON P.SP_CODE = D.SP_CODE" &
                " LEFT JOIN OPD_CATEGORY O ON O.OPDC_CODE = S.OPDC_CODE" &
                " WHERE FIND_IN_SET(S.DO_CODE, @p0) > 0 AND (@p1 = '' OR S.MH_CODE = @p1)" &
                " AND (S.SCH_FROMDATE IS NULL OR S.SCH_FROMDATE < @p3) AND (S.SCH_TODATE IS NULL OR S.SCH_TODATE >= @p2)" &
                " ORDER BY D.DOC_NAME, S.SCH_FROMTIME",
                AppointmentBLL.CodeList(sDoctors), If(hospital, ""), fromDate.Date, toDate.Date.AddDays(1))
            ' Builds the result table by hand, so its column names and types are fixed whatever
            ' the query returns; renaming any column changes the shape handed to callers.
            Dim dt As New DataTable()
            For Each sCol As String In New String() {"DocCode", "DocName", "Speciality", "ScheduleCode", "ScheduleTitle", "datestring", "OPDC_CODE", "OPShort", "OPDescription"}
                dt.Columns.Add(sCol, GetType(String))
            Next
            For Each sCol As String In New String() {"fromTime", "ToTime", "BreakStartTime", "BreakEndTime"}
                dt.Columns.Add(sCol, GetType(Date))
            Next
            dt.Columns.Add("SlotDuation", GetType(Integer))
            ' Walks every calendar day from fromDate to toDate inclusive. When toDate is before
            ' fromDate the loop never runs, and an empty table with its columns is returned.
            Dim dDay As Date = fromDate.Date
            While dDay <= toDate.Date
                ' The invariant culture gives three-letter English day names such as "MON". For
                ' example, SCH_DAYS "mon, wed" matches Mondays and Wednesdays after upper-casing
                ' and trimming.
                Dim sDay As String = dDay.ToString("ddd", Globalization.CultureInfo.InvariantCulture).ToUpper()
                For Each r As DataRow In dtSch.Rows
                    ' The query only proved overlap with the whole span, so each row's own from
                    ' and to dates are checked again against this single day.
                    If Not IsDBNull(r("SCH_FROMDATE")) AndAlso CDate(r("SCH_FROMDATE")).Date > dDay Then Continue For
                    If Not IsDBNull(r("SCH_TODATE")) AndAlso CDate(r("SCH_TODATE")).Date < dDay Then Continue For
                    Dim sDays As String = r("SCH_DAYS").ToString().ToUpper()
                    ' A blank SCH_DAYS puts the schedule on every day.
                    If sDays.Trim() <> "" AndAlso Not sDays.Split(","c).Select(Function(d) d.Trim()).Contains(sDay) Then Continue For
                    Dim row As DataRow = dt.NewRow()
                    row("DocCode") = r("DO_CODE")
                    row("DocName") = r("DOC_NAME")
                    row("Speciality") = r("SPC_DESC")
                    row("ScheduleCode") = r("SCH_CODE")
                    row("ScheduleTitle") = r("SCH_TITLE")
                    row("datestring") = dDay.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                    row("OPDC_CODE") = r("OPDC_CODE")
                    row("OPShort") = r("OPDC_SHORT")
                    row("OPDescription") = r("OPDC_DESC")
                    ' Only the time of day of the stored times is kept and placed on the current
                    ' day; SCH_FROMTIME 09:30 on 05/03 gives 05/03 09:30.
                    row("fromTime") = dDay.Add(CDate(r("SCH_FROMTIME")).TimeOfDay)
                    row("ToTime") = dDay.Add(CDate(r("SCH_TOTIME")).TimeOfDay)
                    ' Break start and end fall back to SCH_FROMTIME independently, so a row with
                    ' only a break start gets a break end at the schedule's start time.
                    row("BreakStartTime") = dDay.Add(CDate(If(IsDBNull(r("SCH_BREAKSTART")), r("SCH_FROMTIME"), r("SCH_BREAKSTART"))).TimeOfDay)
                    row("BreakEndTime") = dDay.Add(CDate(If(IsDBNull(r("SCH_BREAKEND")), r("SCH_FROMTIME"), r("SCH_BREAKEND"))).TimeOfDay)
                    row("SlotDuation") = r("SCH_SLOTDURATION")
                    dt.Rows.Add(row)
                Next
                ' dDay stays at midnight, so comparing it with toDate.Date is exact.
                dDay = dDay.AddDays(1)
            End While
            Return dt
        End Function

    End Class

End Namespace
