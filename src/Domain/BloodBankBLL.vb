Namespace Cylaza.Mediware.CAS.Domain

    Public Class BloodBankBLL

        Public Function Bbank_Dose(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Bbank_Nurse(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Bbank_NurseList(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Bbank_RName(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function BloodBankBagSupplers(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>Blood bags of the hospital issued to the patient (to any patient when ptno is empty) whose number holds the word.</summary>
        Public Function GetBagNumberListForReactionNotes(ByVal sWord As String, ByVal ptno As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT BCSD_FINALBAGNO, BC_CODE, PT_NO, IP_NO FROM BB_COMPONENT_STOCK WHERE MH_CODE = @p0 AND PT_NO IS NOT NULL " &
                "AND (@p1 = '' OR PT_NO = @p1) AND UPPER(BCSD_FINALBAGNO) LIKE @p2 ORDER BY BCSD_FINALBAGNO", If(hoCode, ""), If(ptno, ""), "%" & If(sWord, "").ToUpper() & "%")
        End Function

        Public Function GetBagNumbers(ByVal hoCode As Object, ByVal sFilter As String, ByVal status As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBagTypes(ByVal sWord As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBBMarkedLabTechnicians(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBleedingTypes(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBloodBankParaMeterSettings(ByVal hoCode As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetBloodBankRacks(ByVal sWord As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>Blood components whose name holds the word.</summary>
        Public Function GetBloodComponents(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT BC_CODE, BCC_COMPONENTNAME, BCC_ALIAS FROM BB_COMPONENT WHERE UPPER(BCC_COMPONENTNAME) LIKE @p0 ORDER BY BCC_COMPONENTNAME",
                "%" & If(sFilter, "").ToUpper() & "%")
        End Function

        Public Function GetBloodGroups(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCamps(ByVal sWord As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetComponentBloodBagNos(ByVal sWord As String, ByVal componentCode As String, ByVal typeCode As String, ByVal bloodGroup As Object, ByVal crossMatchRights As Object, ByVal componentRight As Object, ByVal rightStatus As Object, ByVal hoCode As String, ByVal requestCode As Object, ByVal assignedComponent As Object, ByVal strString As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDiscardReason(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctors(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDonors(ByVal sWord As String, ByVal dtype As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetLabTechnicians(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMaxPintNo(ByVal componentCode As String, ByVal typeCode As String, ByVal requestCode As Object, ByVal hoCode As String) As Integer
            Throw New NotImplementedException()
        End Function

        Public Function GetModuleBasedProcedures(ByVal modCode As String, ByVal sWord As String, ByVal ouCode As String, ByVal hoCode As String, ByVal pdCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNextComponentBloodBagNo(ByVal hoCode As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetRBCTypes(ByVal sWord As String, ByVal componentcode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRequestedBloodComponents(ByVal sWord As String, ByVal requestCode As String, ByVal componentRight As String, ByVal rightStatus As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LastbagSummary(ByVal value1 As Object, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function RePendingScreeingBags(ByVal rackID As String, ByVal category As String, ByVal sWord As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
