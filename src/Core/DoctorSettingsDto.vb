Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Holds settings in three kinds of property: Booleans that read False until set, Strings that
    ''' read Nothing until set, and Objects that take any value.
    ''' </summary>
    Public Class DoctorSettingsDto

        Public Property AlleryAlertIfNonConsulted As Boolean

        Public Property chkBeingSeenOpt As String

        Public Property ConsultType As String

        Public Property DefaultDocLabel As String

        Public Property DisableAllergyAlert As Boolean

        Public Property DispToken As String

        ''' <summary>
        ''' EnableAgeGroupMedBlock, EnableTextSelection and ShowAllPharmacyStockInPresc are Object,
        ''' so a caller must convert them before using them as a flag or text.
        ''' </summary>
        Public Property EnableAgeGroupMedBlock As Object

        Public Property EnableTextSelection As Object

        Public Property ExternalReferrence As String

        Public Property HideOPResultView As Boolean

        Public Property LoadDeptWisePrcdAndMedc As Boolean

        Public Property OrderByToken As String

        Public Property ShowAllPharmacyStockInPresc As Object

        Public Property ShowAppointmentTimeinPatList As String

        Public Property ShowLabResultsInRightPanel As String

        Public Property ShowSignificantData As Boolean

        Public Property ShowStockStatus As Boolean

        Public Property ShowStoreStock As Boolean

        Public Property TokenDispTV As String

        Public Property WithPtName As String

        Public Property WithPtno As String

    End Class

End Namespace
