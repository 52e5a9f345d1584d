Namespace Cylaza.Mediware.CAS.Domain

    Public Class BloodBankBLL

        Public Function Bbank_Dose(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT DS_CODE, DSC_DESC FROM BB_DOSE WHERE UPPER(DSC_DESC) LIKE @p0 ORDER BY DSC_DESC", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The nurses of the blood bank (NRC_BLOODBANK = 'Y') whose name holds sWord.</summary>
        Public Function Bbank_Nurse(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT NR_SLNO, NR_NAME FROM NURSE WHERE NVL(NRC_BLOODBANK, 'N') = 'Y' AND NVL(NR_ACTIVE, 'Y') = 'Y' AND UPPER(NR_NAME) LIKE @p0 ORDER BY NR_NAME", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>All active nurses whose name holds sWord.</summary>
        Public Function Bbank_NurseList(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT NR_SLNO, NR_NAME FROM NURSE WHERE NVL(NR_ACTIVE, 'Y') = 'Y' AND UPPER(NR_NAME) LIKE @p0 ORDER BY NR_NAME", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>Items (drugs) whose name holds sWord.</summary>
        Public Function Bbank_RName(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT IT_CODE, ITC_DESC FROM ITEM_MASTER WHERE UPPER(ITC_DESC) LIKE @p0 ORDER BY ITC_DESC", SqlText.LikeWord(sWord))
        End Function

        Public Function BloodBankBagSupplers(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT SUPPLIERCODE, SUPPLIERNAME, ADDRESS, CONTACTNO FROM BB_BAG_SUPPLIER WHERE UPPER(SUPPLIERNAME) LIKE @p0 ORDER BY SUPPLIERNAME", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>Blood bags of the hospital issued to the patient (to any patient when ptno is empty) whose number holds the word, with the donor, the patient's name and the request.</summary>
        Public Function GetBagNumberListForReactionNotes(ByVal sWord As String, ByVal ptno As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT S.BCSD_FINALBAGNO, S.BC_CODE, S.PT_NO, S.IP_NO, S.BCSD_BLOODVOLUME, S.BBBD_DONORID, D.DNC_NAME, S.PT_NO AS BR_PATIENTID, P.PTC_PTNAME, " &
                "S.BCSD_ASSIGNEDREQ AS BR_CODE, S.IP_NO AS BR_IPNO FROM BB_COMPONENT_STOCK S LEFT JOIN BB_DONOR D ON D.DNC_CODE = S.BBBD_DONORID LEFT JOIN PATIENT P ON P.PT_NO = S.PT_NO " &
                "WHERE S.MH_CODE = @p0 AND S.PT_NO IS NOT NULL AND (@p1 = '' OR S.PT_NO = @p1) AND UPPER(S.BCSD_FINALBAGNO) LIKE @p2 ORDER BY S.BCSD_FINALBAGNO", If(hoCode, ""), If(ptno, ""), "%" & If(sWord, "").ToUpper() & "%")
        End Function

        ''' <summary>
        ''' The bags of the hospital whose number holds sFilter, of the status given (all when it is
        ''' empty), with the days left to their expiry.
        ''' </summary>
        Public Function GetBagNumbers(ByVal hoCode As Object, ByVal sFilter As String, ByVal status As String) As DataTable
            Return DataHelper.GetTable("SELECT S.BCSD_FINALBAGNO, S.BCSH_EXPIRYDATE, G.BGC_ALIAS, S.BCSD_BLOODVOLUME, C.BCC_COMPONENTNAME, " &
                "DATEDIFF(S.BCSH_EXPIRYDATE, CURDATE()) AS DAYSTOEXP " &
                "FROM BB_COMPONENT_STOCK S LEFT JOIN BB_COMPONENT C ON C.BC_CODE = S.BC_CODE LEFT JOIN BLOOD_GROUP G ON G.BLOODGROUPCODE = S.BG_CODE " &
                "WHERE S.MH_CODE = @p0 AND (@p1 = '' OR S.BCSD_STATUS = @p1) AND UPPER(S.BCSD_FINALBAGNO) LIKE @p2 ORDER BY S.BCSD_FINALBAGNO",
                SqlText.Str(hoCode), SqlText.Str(status), SqlText.LikeWord(sFilter))
        End Function

        Public Function GetBagTypes(ByVal sWord As String, ByVal hoCode As String) As DataTable
            ' Blood bag types of the hospital whose name holds the word.
            Return DataHelper.GetTable("SELECT BT_CODE, BTC_NAME FROM BB_BAG_TYPE WHERE MH_CODE = @p1 AND UPPER(BTC_NAME) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY BTC_NAME", sWord & "", hoCode & "")
        End Function

        ''' <summary>The lab technicians marked for the blood bank whose name holds sWord.</summary>
        Public Function GetBBMarkedLabTechnicians(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT LT_CODE, LTC_DESC FROM LAB_TECHNICIAN WHERE NVL(LTC_BBMARKED, 'N') = 'Y' AND UPPER(LTC_DESC) LIKE @p0 ORDER BY LTC_DESC", SqlText.LikeWord(sWord))
        End Function

        Public Function GetBleedingTypes(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT BBT_CODE AS TypeCode, BBTC_NAME AS TypeName, BBTN_GAPDAYS AS BleedingGapDays FROM BB_BLEEDING_TYPE WHERE UPPER(BBTC_NAME) LIKE @p0 ORDER BY BBTC_NAME", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The blood bank's settings of the hospital (its row of BB_PARAM_SETTINGS).</summary>
        Public Function GetBloodBankParaMeterSettings(ByVal hoCode As String) As BloodBankParamSetingDTO
            Dim dto As New BloodBankParamSetingDTO
            Dim dt As DataTable = DataHelper.GetTable("SELECT BBP_SHOWMARKEDTECH FROM BB_PARAM_SETTINGS WHERE MH_CODE = @p0", SqlText.Str(hoCode))
            If dt.Rows.Count > 0 Then dto.ShowOnluMarkedTechi = SqlText.Str(dt.Rows(0)("BBP_SHOWMARKEDTECH"))
            Return dto
        End Function

        Public Function GetBloodBankRacks(ByVal sWord As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT BBRC_RACKID, BBRC_RACKNAME FROM BB_RACK WHERE MH_CODE = @p0 AND UPPER(BBRC_RACKNAME) LIKE @p1 ORDER BY BBRC_RACKNAME", SqlText.Str(hoCode), SqlText.LikeWord(sWord))
        End Function

        ''' <summary>Blood components whose name holds the word, with their expiry limits and default volume.</summary>
        Public Function GetBloodComponents(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT BC_CODE, BCC_COMPONENTNAME, BCC_ALIAS, BCN_EXPLIMIT, BCC_EXPTYPE, BCN_DEFAULTBLOODVOLUME FROM BB_COMPONENT WHERE UPPER(BCC_COMPONENTNAME) LIKE @p0 ORDER BY BCC_COMPONENTNAME",
                "%" & If(sFilter, "").ToUpper() & "%")
        End Function

        Public Function GetBloodGroups(ByVal value1 As String) As DataTable
            Return DataHelper.GetTable("SELECT BLOODGROUPCODE AS BG_CODE, BGC_ALIAS FROM BLOOD_GROUP WHERE UPPER(BGC_ALIAS) LIKE @p0 ORDER BY BGC_ALIAS", SqlText.LikeWord(value1))
        End Function

        Public Function GetCamps(ByVal sWord As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT CAMPN_ID, CAMPC_NAME AS Camp FROM BB_CAMP WHERE MH_CODE = @p0 AND UPPER(CAMPC_NAME) LIKE @p1 ORDER BY CAMPC_NAME", SqlText.Str(hoCode), SqlText.LikeWord(sWord))
        End Function

        ''' <summary>
        ''' The bags in stock (status S, not expired) of the hospital whose number holds sWord, read
        ''' under the rights of the request: the component and type asked for, unless the user has the
        ''' component right (componentRight Y) and all components are asked (rightStatus Y); the bags
        ''' cross-matched compatible (result C) for the request when crossMatchRights is Y, else the
        ''' bags of the blood group asked; the bags assigned to the request when assignedComponent is
        ''' Y, else the bags not assigned; only bags kept in a rack when the rack is mandatory (strString Y).
        ''' </summary>
        Public Function GetComponentBloodBagNos(ByVal sWord As String, ByVal componentCode As String, ByVal typeCode As String, ByVal bloodGroup As Object, ByVal crossMatchRights As Object, ByVal componentRight As Object, ByVal rightStatus As Object, ByVal hoCode As String, ByVal requestCode As Object, ByVal assignedComponent As Object, ByVal strString As String) As DataTable
            Dim sql As String = "SELECT S.BCSD_FINALBAGNO AS BagNo, S.BG_CODE AS BloodGroupCode, G.BGC_ALIAS AS BloodGroupName, S.BCSH_EXPIRYDATE AS BagExpiry, " &
                "R.BBRC_RACKNAME AS RackName, S.BBRC_RACKID AS RackCode, S.BCSD_SEGMENTNO AS SegmentNo, S.BCSD_BLOODVOLUME " &
                "FROM BB_COMPONENT_STOCK S LEFT JOIN BLOOD_GROUP G ON G.BLOODGROUPCODE = S.BG_CODE LEFT JOIN BB_RACK R ON R.BBRC_RACKID = S.BBRC_RACKID " &
                "WHERE S.MH_CODE = @p0 AND S.BCSD_STATUS = 'S' AND S.BCSH_EXPIRYDATE >= CURDATE() AND UPPER(S.BCSD_FINALBAGNO) LIKE @p1"
            If Not (SqlText.Str(componentRight) = "Y" AndAlso SqlText.Str(rightStatus) = "Y") Then
                sql &= " AND S.BC_CODE = @p2 AND (@p3 = '' OR S.BRT_TYPECODE = @p3)"
            End If
            If SqlText.Str(crossMatchRights) = "Y" Then
                sql &= " AND EXISTS (SELECT 1 FROM BB_CROSSMATCH X WHERE X.BCSD_FINALBAGNO = S.BCSD_FINALBAGNO AND X.BRQ_CODE = @p4 AND X.BCMC_RESULT = 'C')"
            Else
                sql &= " AND (@p5 = '' OR S.BG_CODE = @p5)"
            End If
            If SqlText.Str(assignedComponent) = "Y" Then
                sql &= " AND S.BCSD_ASSIGNEDREQ = @p4"
            Else
                sql &= " AND NVL(S.BCSD_ASSIGNEDREQ, '') = ''"
            End If
            If SqlText.Str(strString) = "Y" Then sql &= " AND NVL(S.BBRC_RACKID, '') <> ''"
            Return DataHelper.GetTable(sql & " ORDER BY S.BCSH_EXPIRYDATE, S.BCSD_FINALBAGNO",
                SqlText.Str(hoCode), SqlText.LikeWord(sWord), SqlText.Str(componentCode), SqlText.Str(typeCode), SqlText.Str(requestCode), SqlText.Str(bloodGroup))
        End Function

        ''' <summary>The reasons for discarding blood (REASON of kind D) that hold sWord.</summary>
        Public Function GetDiscardReason(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT RS_CODE, RSC_DESC FROM REASON WHERE RSC_TYPE = 'D' AND UPPER(RSC_DESC) LIKE @p0 ORDER BY RSC_DESC", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The active doctors whose name holds sWord.</summary>
        Public Function GetDoctors(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE, DOC_NAME FROM DOCTOR WHERE NVL(DOC_STATUS, 'Y') = 'Y' AND UPPER(DOC_NAME) LIKE @p0 ORDER BY DOC_NAME", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The donors of the hospital whose name holds sWord, of the donor type given (all when it is empty).</summary>
        Public Function GetDonors(ByVal sWord As String, ByVal dtype As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT DNC_CODE, DNC_NAME, DNC_DONORTYPE FROM BB_DONOR WHERE MH_CODE = @p0 AND (@p1 = '' OR DNC_DONORTYPE = @p1) AND UPPER(DNC_NAME) LIKE @p2 ORDER BY DNC_NAME",
                SqlText.Str(hoCode), SqlText.Str(dtype), SqlText.LikeWord(sWord))
        End Function

        Public Function GetLabTechnicians(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT LT_CODE, LTC_DESC FROM LAB_TECHNICIAN WHERE UPPER(LTC_DESC) LIKE @p0 ORDER BY LTC_DESC", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The pints of the component (and type, when given) that the request asks for.</summary>
        Public Function GetMaxPintNo(ByVal componentCode As String, ByVal typeCode As String, ByVal requestCode As Object, ByVal hoCode As String) As Integer
            Return CInt(DataHelper.GetScalar("SELECT NVL(SUM(BRQN_PINTS), 0) FROM BB_REQUEST_DETAIL WHERE BRQ_CODE = @p0 AND BC_CODE = @p1 AND (@p2 = '' OR BRT_TYPECODE = @p2) AND MH_CODE = @p3",
                SqlText.Str(requestCode), SqlText.Str(componentCode), SqlText.Str(typeCode), SqlText.Str(hoCode)))
        End Function

        ''' <summary>
        ''' The procedures that the module offers in the hospital (at the outlet, when given; only
        ''' pdCode, when given) whose name holds sWord.
        ''' </summary>
        Public Function GetModuleBasedProcedures(ByVal modCode As String, ByVal sWord As String, ByVal ouCode As String, ByVal hoCode As String, ByVal pdCode As String) As DataTable
            Return DataHelper.GetTable("SELECT DISTINCT P.PD_CODE, P.PDC_DESC FROM MODULE_PROCEDURE M JOIN PROCEDURES P ON P.PD_CODE = M.PD_CODE " &
                "WHERE M.MO_CODE = @p0 AND M.MH_CODE = @p1 AND (@p2 = '' OR M.OU_CODE = @p2) AND (@p3 = '' OR P.PD_CODE = @p3) AND UPPER(P.PDC_DESC) LIKE @p4 ORDER BY P.PDC_DESC",
                SqlText.Str(modCode), SqlText.Str(hoCode), SqlText.Str(ouCode), SqlText.Str(pdCode), SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The number the next component bag of the hospital gets: one past the highest so far.</summary>
        Public Function GetNextComponentBloodBagNo(ByVal hoCode As String) As String
            Return CStr(DataHelper.GetScalar("SELECT NVL(MAX(BCSN_BAGSLNO), 0) + 1 FROM BB_COMPONENT_STOCK WHERE MH_CODE = @p0", SqlText.Str(hoCode)))
        End Function

        ''' <summary>The types of the component (of all components when it is empty) whose name holds sWord.</summary>
        Public Function GetRBCTypes(ByVal sWord As String, ByVal componentcode As String) As DataTable
            Return DataHelper.GetTable("SELECT BRT_TYPECODE, BRT_TYPENAME FROM BB_RBC_TYPE WHERE (@p0 = '' OR BC_CODE = @p0) AND UPPER(BRT_TYPENAME) LIKE @p1 ORDER BY BRT_TYPENAME",
                SqlText.Str(componentcode), SqlText.LikeWord(sWord))
        End Function

        ''' <summary>
        ''' The components that the request asks for, whose name holds sWord; every active component
        ''' (with what the request asks of it) when the user has the component right (componentRight Y)
        ''' and all components are asked (rightStatus Y).
        ''' </summary>
        Public Function GetRequestedBloodComponents(ByVal sWord As String, ByVal requestCode As String, ByVal componentRight As String, ByVal rightStatus As String, ByVal hoCode As String) As DataTable
            If SqlText.Str(componentRight) = "Y" AndAlso SqlText.Str(rightStatus) = "Y" Then
                Return DataHelper.GetTable("SELECT C.BC_CODE AS ComponentCode, C.BCC_COMPONENTNAME AS ComponentName, NVL(R.BRT_TYPECODE, '') AS TypeCode, NVL(R.BRQN_PINTS, 0) AS MaxPints " &
                    "FROM BB_COMPONENT C LEFT JOIN BB_REQUEST_DETAIL R ON R.BC_CODE = C.BC_CODE AND R.BRQ_CODE = @p0 AND R.MH_CODE = @p1 " &
                    "WHERE NVL(C.BCC_STATUS, 'Y') = 'Y' AND UPPER(C.BCC_COMPONENTNAME) LIKE @p2 ORDER BY C.BCC_COMPONENTNAME", SqlText.Str(requestCode), SqlText.Str(hoCode), SqlText.LikeWord(sWord))
            End If
            Return DataHelper.GetTable("SELECT C.BC_CODE AS ComponentCode, C.BCC_COMPONENTNAME AS ComponentName, NVL(R.BRT_TYPECODE, '') AS TypeCode, R.BRQN_PINTS AS MaxPints " &
                "FROM BB_REQUEST_DETAIL R JOIN BB_COMPONENT C ON C.BC_CODE = R.BC_CODE " &
                "WHERE R.BRQ_CODE = @p0 AND R.MH_CODE = @p1 AND UPPER(C.BCC_COMPONENTNAME) LIKE @p2 ORDER BY C.BCC_COMPONENTNAME", SqlText.Str(requestCode), SqlText.Str(hoCode), SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The screenings of the bag in the hospital, the last first.</summary>
        Public Function LastbagSummary(ByVal value1 As Object, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT BBS_DATE, DATE_FORMAT(BBS_DATE, '%d/%m/%Y') AS LastSCreenDate FROM BB_SCREENING WHERE BCSD_FINALBAGNO = @p0 AND MH_CODE = @p1 ORDER BY BBS_DATE DESC",
                SqlText.Str(value1), SqlText.Str(hoCode))
        End Function

        ''' <summary>
        ''' The bags in stock (status S) of the hospital marked for screening again, in the rack and of
        ''' the category given (any when empty), whose number holds sWord.
        ''' </summary>
        Public Function RePendingScreeingBags(ByVal rackID As String, ByVal category As String, ByVal sWord As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT S.BCSD_FINALBAGNO AS BagNo, S.BCSD_SEGMENTNO AS SegmentNo, S.BCSD_LOTNO AS LotNo, S.BG_CODE AS BloodGroupCode, G.BGC_ALIAS AS BloodGroupName, " &
                "S.BCSD_BLOODVOLUME AS BloodVolume, S.BC_CODE AS ComponentCode, S.BRT_TYPECODE AS ComponetTypeCode, C.BCC_COMPONENTNAME AS ComponentName, " &
                "DATE_FORMAT(S.BCSH_EXPIRYDATE, '%d/%m/%Y') AS ExpiryDate " &
                "FROM BB_COMPONENT_STOCK S LEFT JOIN BB_COMPONENT C ON C.BC_CODE = S.BC_CODE LEFT JOIN BLOOD_GROUP G ON G.BLOODGROUPCODE = S.BG_CODE " &
                "WHERE S.MH_CODE = @p0 AND S.BCSD_STATUS = 'S' AND NVL(S.BCSC_RESCREEN, 'N') = 'Y' AND (@p1 = '' OR S.BBRC_RACKID = @p1) AND (@p2 = '' OR S.BCSC_CATEGORY = @p2) " &
                "AND UPPER(S.BCSD_FINALBAGNO) LIKE @p3 ORDER BY S.BCSD_FINALBAGNO", SqlText.Str(hoCode), SqlText.Str(rackID), SqlText.Str(category), SqlText.LikeWord(sWord))
        End Function

    End Class

End Namespace
