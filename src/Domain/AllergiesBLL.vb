Namespace Cylaza.Mediware.CAS.Domain

    Public Class AllergiesBLL

        ''' <summary>The drug database's codes (CODE) of the generics that the patient is allergic to.</summary>
        Public Function GetDrugAllergy(ByVal patientId As Object) As DataTable
            Return DataHelper.GetTable("SELECT M.DRUGDBCODE AS CODE FROM ALLERGY A JOIN DRUGDB_MAPPING M ON M.DM_TYPE = 'generic' AND M.DM_EXTERNAL = 'N' AND M.DM_ITEMCODE = A.CM_CODE " &
                "WHERE A.PT_NO = @p0 AND A.ALLERGYTYPE = 'D' ORDER BY A.ALG_SLNO", patientId)
        End Function

        ''' <summary>
        ''' A patient's allergies, at most nMax rows. sType "D": drug allergies (GenericName, MedicineItem,
        ''' REMARKS); "X": the other kinds (ALLERGYTYPE E/F/P/S/O, ALGYTYPE its name, OtherAllergy);
        ''' "": the patient's note on allergies (OTHERALLERGY, e.g. "NKA").
        ''' </summary>
        Public Function RetrieveAsDt(ByVal ptNo As String, ByVal nMax As Integer, ByVal sType As String) As DataTable
            Select Case sType
                Case "D"
                    Return DataHelper.GetTable("SELECT ALG_SLNO, GENERICNAME AS GenericName, MEDICINEITEM AS MedicineItem, REMARKS, ALG_DATE FROM ALLERGY WHERE PT_NO = @p0 AND ALLERGYTYPE = 'D' ORDER BY ALG_SLNO LIMIT " & CInt(nMax), ptNo)
                Case "X"
                    Return DataHelper.GetTable("SELECT ALG_SLNO, ALLERGYTYPE, DECODE(ALLERGYTYPE, 'E', 'Environment', 'F', 'Food', 'P', 'Plants', 'S', 'Semi-Medical', 'Others') AS ALGYTYPE, OTHERALLERGY AS OtherAllergy, REMARKS, ALG_DATE FROM ALLERGY WHERE PT_NO = @p0 AND ALLERGYTYPE IN ('E', 'F', 'P', 'S', 'O') ORDER BY ALG_SLNO LIMIT " & CInt(nMax), ptNo)
                Case Else
                    Return DataHelper.GetTable("SELECT ALG_SLNO, OTHERALLERGY, REMARKS, ALG_DATE FROM ALLERGY WHERE PT_NO = @p0 AND ALLERGYTYPE = 'N' ORDER BY ALG_SLNO DESC LIMIT " & CInt(nMax), ptNo)
            End Select
        End Function

    End Class

End Namespace
