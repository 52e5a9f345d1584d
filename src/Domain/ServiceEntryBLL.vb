Namespace Cylaza.Mediware.CAS.Domain

    Public Class ServiceEntryBLL

        Public Function GetDiscountAuthlist(ByVal searchStr As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDiscountCategList(ByVal searchStr As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEquipmentlist(ByVal sWord As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEquipProListByProDesc(ByVal procedureName As String, ByVal scode As String, ByVal rccode As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMultiProListByProDesc(ByVal procedureName As String, ByVal resCode As String, ByVal repCode As String, ByVal hoCode As String, ByVal value5 As String, ByVal schemeNameDisplay As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMultiProListByProDescPK(ByVal iPNO As String, ByVal pKCODE As String, ByVal procedureName As String, ByVal hoCode As String, Optional ByVal value5 As String = "", Optional ByVal value6 As String = "") As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
