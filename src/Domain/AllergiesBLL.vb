Namespace Cylaza.Mediware.CAS.Domain

    Public Class AllergiesBLL

        Public Function GetDrugAllergy(ByVal patientId As Object) As DataTable
            Throw New NotImplementedException()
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
