Namespace Cylaza.Mediware.CAS.Core

    Public Class BloodBankParamSetingDTO


    End Class

End Namespace
