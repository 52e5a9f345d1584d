Namespace Cylaza.Mediware.CAS.Domain

    Public Class DeliveryEntryBLL

        ''' <summary>Anaesthesia types whose name holds the word.</summary>
        Public Function GetAnesthesiaType(ByVal word As String) As DataTable
            Return DataHelper.GetTable("SELECT AN_CODE, ANC_DESC FROM ANAESTHESIA_TYPE WHERE UPPER(ANC_DESC) LIKE @p0 ORDER BY ANC_DESC", "%" & If(word, "").ToUpper() & "%")
        End Function

        ''' <summary>Delivery types whose name holds the word.</summary>
        Public Function GetDeliveryType(ByVal word As String) As DataTable
            Return DataHelper.GetTable("SELECT DT_CODE, DTC_DESC FROM DELIVERY_TYPE WHERE UPPER(DTC_DESC) LIKE @p0 ORDER BY DTC_DESC", "%" & If(word, "").ToUpper() & "%")
        End Function

        ''' <summary>Units whose name holds the word.</summary>
        Public Function GetUnits(ByVal word As String) As DataTable
            Return DataHelper.GetTable("SELECT UT_CODE, UTC_DESC FROM UNIT WHERE UPPER(UTC_DESC) LIKE @p0 ORDER BY UTC_DESC", "%" & If(word, "").ToUpper() & "%")
        End Function

    End Class

End Namespace
