Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSBloodTransfusionMonitoringBLL


    End Class

End Namespace
