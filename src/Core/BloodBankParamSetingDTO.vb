Namespace Cylaza.Mediware.CAS.Core

    Public Class BloodBankParamSetingDTO

        ''' <summary>"Y": the blood bank lists only the lab technicians marked for it.</summary>
        Public Property ShowOnluMarkedTechi As String = ""

    End Class

End Namespace
