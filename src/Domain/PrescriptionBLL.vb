Namespace Cylaza.Mediware.CAS.Domain

    Public Class PrescriptionBLL

        Public Function GetPrescriptionTemplate(ByVal value1 As String, ByVal mhCode As String, ByVal doCode As String, ByVal sWord As String) As DataTable
            ' Templates of the kind (COC_TYPE; any kind when empty) of the hospital whose description holds
            ' the word: those of the doctor, or of every doctor when no doctor is given; with their creator.
            Return DataHelper.GetTable("SELECT T.CO_CODE AS Co_code, T.COC_DESC AS Coc_desc, NVL(U.USC_NAME, T.US_CODE) AS username FROM ORDER_TEMPLATE T " &
                "LEFT JOIN USERS U ON U.US_CODE = T.US_CODE WHERE (@p0 = '' OR T.COC_TYPE = @p0) AND T.MH_CODE = @p1 AND (@p2 = '' OR T.DO_CODE = @p2) " &
                "AND UPPER(T.COC_DESC) LIKE CONCAT('%', UPPER(@p3), '%') ORDER BY T.COC_DESC", value1 & "", mhCode & "", doCode & "", sWord & "")
        End Function

        ''' <summary>
        ''' The count of the medicine a prescription needs: the daily quantity of the dosage
        ''' frequency (DOSAGE_FREQUENCY.DSN_QTY) times the dosage times the days of the period
        ''' (period type 1/D days, 2/W weeks of 7, 3/H hours of a 24th day, 4/M months of 30, 5/Y
        ''' years of 365 days).
        ''' </summary>
        Public Function GetTotalMedCount(ByVal nFreqCode As Integer, ByVal nDosage As Double, ByVal sUnitCode As String, ByVal nPeriod As Double, ByVal speriodType As String, ByVal sItemCode As String, ByVal sGenCode As String) As Object
            Dim daily As Object = DataHelper.GetScalar("SELECT DSN_QTY FROM DOSAGE_FREQUENCY WHERE DS_CODE = @p0", nFreqCode.ToString())
            If daily Is Nothing OrElse IsDBNull(daily) Then Return 0.0
            Dim days As Double
            Select Case (speriodType & "").Trim().ToUpper()
                Case "1", "D", "DAYS" : days = nPeriod
                Case "2", "W", "WEEKS" : days = nPeriod * 7
                Case "3", "H", "HOURS" : days = nPeriod / 24
                Case "4", "M", "MONTHS" : days = nPeriod * 30
                Case "5", "Y", "YEARS" : days = nPeriod * 365
                Case Else : days = nPeriod
            End Select
            Return CDbl(daily) * nDosage * days
        End Function

        ''' <summary>The infusions given in the emergency room for the consultation nOpnKey, in the order they were entered.</summary>
        Public Function LoadERInfusions(ByVal nOpnKey As Long) As DataTable
            Return DataHelper.GetTable("SELECT I.ERI_EDITTIME AS EditTime, NVL(F.FTC_DESC, I.FTN_CODE) AS FluidName, I.ERI_ORDERDATE AS OrderDate, I.ERI_ORDERTIME AS OrderTime, I.ERI_INFTIME AS InfTime, I.ERI_ADDITIVES AS Additives, D.DOC_NAME AS OrderedDRName, I.ERI_STARTTIME AS StartTime, I.ERI_ENDTIME AS EndTime, I.ERI_GIVENBY AS GivenBy, I.ERI_CHECKEDBY AS CheckedBy FROM ER_INFUSION I LEFT JOIN FLUID_TYPE F ON F.FTN_CODE = I.FTN_CODE LEFT JOIN DOCTOR D ON D.DO_CODE = I.ORDER_DOCODE WHERE I.OPN_KEY = @p0 ORDER BY I.ERI_SLNO", nOpnKey)
        End Function

        ''' <summary>The medicines given in the emergency room for the consultation nOpnKey (USERNAME: who entered each), in the order they were entered.</summary>
        Public Function LoadERMedications(ByVal nOpnKey As Long) As DataTable
            Return DataHelper.GetTable("SELECT M.ERM_EDITTIME AS EditTime, NVL(I.ITC_DESC, M.IT_CODE) AS FullMedicineName, M.ERM_ORDERTIME AS OrderTime, M.ERM_DOSAGE AS Dosage, M.ERM_UOM AS UOM, M.ERM_ROUTE AS Route, D.DOC_NAME AS OrderedDoc, M.ERM_CHECKEDBY AS CheckedBy, M.ERM_GIVENBY AS GivenBy, M.ERM_GIVENTIME AS GivenTime, U.USC_NAME AS USERNAME FROM ER_MEDICATION M LEFT JOIN ITEM_MASTER I ON I.IT_CODE = M.IT_CODE LEFT JOIN DOCTOR D ON D.DO_CODE = M.ORDER_DOCODE LEFT JOIN USERS U ON U.US_CODE = M.US_CODE WHERE M.OPN_KEY = @p0 ORDER BY M.ERM_SLNO", nOpnKey)
        End Function

        Public Function PrescriptionTemplateAll(ByVal pt_no As String, ByVal tempCode As String, ByVal doCode As String, ByVal sWord As String, ByVal genericCode As Object, ByVal pharmacyCode As Object, ByVal consultType As Object, ByVal allergyDisp As Boolean) As DataTable
            ' The medicines of a template whose name holds the word, with the template's dosage.
            Return MedicineBLL.MedicineList(doCode, False, Convert.ToString(genericCode), sWord, Convert.ToString(pharmacyCode), True, 0, False, "", False, tempCode & "")
        End Function

    End Class

End Namespace
