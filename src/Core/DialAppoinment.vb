Namespace Cylaza.Mediware.CAS.Core

    Public Class DialAppoinment

        Public Property DBC_CONFIRM As Object

        Public Property DBC_MARK As Object

        Public Property DBC_PTADD1 As String

        Public Property DBC_PTEMAIL As Object

        Public Property DBC_PTMOBILE As Object

        Public Property DBC_PTNAME As Object

        Public Property DBC_PTSEX As Object

        ''' <summary>
        ''' DBD_BOOKDATE is a String while DBD_BOOKFRMTIME and DBD_BOOKTOTIME are Date, so the
        ''' booking date is neither parsed nor checked here.
        ''' </summary>
        Public Property DBD_BOOKDATE As String

        Public Property DBD_BOOKFRMTIME As Date

        Public Property DBD_BOOKTOTIME As Date

        ''' <summary>
        ''' Object, like DBD_PTDOB, so it can hold DBNull; GenFunction.GetDateString writes "" for
        ''' that.
        ''' </summary>
        Public Property DBD_EDITDATE As Object

        Public Property DBD_ENTDATE As Date

        Public Property DBD_PTDOB As Object

        Public Property DV_SLNO As Object

        Public Property PT_NO As String

    End Class

End Namespace
