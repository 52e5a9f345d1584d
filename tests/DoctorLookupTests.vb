''' <summary>The doctor and department look-ups, on doctors of two departments of hospital H-HO1.</summary>
<Collection("App")>
Public Class DoctorLookupTests

    Private ReadOnly app As AppFixture
    ''' <summary>
    ''' The Shared flag makes the rows go in once for all tests of the class. It is set before the
    ''' inserts, so if one throws, later constructors skip the seed instead of repeating it; no lock
    ''' guards it.
    ''' </summary>
    Private Shared seeded As Boolean

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
        If seeded Then Return
        seeded = True
        app.Sql("INSERT INTO DEPARTMENT (DP_CODE, DPC_DESC, DPC_FAVOURITE) VALUES ('H-DP1', 'HDEPTCARDIO', 'Y'), ('H-DP2', 'HDEPTNEURO', 'N'), ('H-DP3', 'HDEPTEMPTY', 'N'), ('H-DP4', 'HQDEPT WOMEN''S & KIDS', 'N')")
        ' Specialities link doctors to departments: H-SP1 to H-DP1 (HDEPTCARDIO) and H-SP2 to
        ' H-DP2 (HDEPTNEURO). The dpcode and Dept filters, and the department names in
        ' BB-GetDoctor, come through this link.
        app.Sql("INSERT INTO SPECIALITY (SP_CODE, SPC_DESC, DP_CODE) VALUES ('H-SP1', 'HSPECCARDIO', 'H-DP1'), ('H-SP2', 'HSPECNEURO', 'H-DP2'), ('H-SP4', 'HQSPEC', 'H-DP4')")
        ' H-D1 is the only doctor with DOC_FAVOURITE Y, so its InsertDoctor call ends in 'Y' and
        ' the others' in 'N'. It also has visit type OP, for the VstType=OP&Favourite=Y row.
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE, DOC_PHONE, DOC_VISITTYPE, DOC_FAVOURITE) VALUES ('H-D1', 'HDRALPHA', 'H-SP1', '111', 'OP', 'Y')")
        ' The block-billed H-D2 is the doctor that the Callfrom=PB and Callfrom=BE calls are
        ' expected to leave out.
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE, DOC_BLOCKBILL) VALUES ('H-D2', 'HDRBRAVO', 'H-SP1', 'Y')")
        ' H-D3, the casualty doctor, is the one that CR_ERDoctors lists for CallFrom=ER.
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE, DOC_CASUALTY) VALUES ('H-D3', 'HDRCHARLIE', 'H-SP2', 'Y')")
        ' DOC_STATUS N keeps H-D4 out of the plain and the active look-ups.
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE, DOC_STATUS) VALUES ('H-D4', 'HDRDELTA', 'H-SP1', 'N')")
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE, DOC_PHYSIO) VALUES ('H-D5', 'HDRECHO', 'H-SP2', 'Y')")
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE, DOC_RADIOLOGIST) VALUES ('H-D6', 'HDRFOXTROT', 'H-SP2', 'Y')")
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE, DOC_SURGEON) VALUES ('H-D7', 'HDRGOLF', 'H-SP1', 'N')")
        ' H-D8 and H-D9 have no VW_DOCTOR row. The plain EMR-GetDoctor search is expected to leave
        ' H-D8 out, while BB-GetDoctor and EMR-ActiveGetDoctor list it.
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('H-D8', 'HDRHOTEL', 'H-SP1'), ('H-D9', 'HQDOCTOR', 'H-SP4')")
        app.Sql("INSERT INTO VW_DOCTOR (DO_CODE, MH_CODE) VALUES ('H-D1', 'H-HO1'), ('H-D2', 'H-HO1'), ('H-D3', 'H-HO1'), ('H-D4', 'H-HO1'), ('H-D5', 'H-HO1'), ('H-D6', 'H-HO1'), ('H-D7', 'H-HO1')")
        ' H-U1 is linked to H-D1 and H-D5 at H-HO1, and to H-D3 at H-HO2. The user-wise list for
        ' H-HO1 is therefore expected to show HDRECHO but not H-D3.
        app.Sql("INSERT INTO USER_DOCTOR (US_CODE, DO_CODE, MH_CODE) VALUES ('H-U1', 'H-D1', 'H-HO1'), ('H-U1', 'H-D5', 'H-HO1'), ('H-U1', 'H-D3', 'H-HO2')")
        app.Sql("INSERT INTO REF_HOSPITAL (RH_CODE, RHC_DESC) VALUES ('H-RH1', 'HREFHOSPONE')")
        ' EMR_ExternalDoctorList finds this outside doctor by name and must not list the
        ' hospital's own H-D1.
        app.Sql("INSERT INTO REF_DOCTOR (RD_CODE, RDC_NAME, RH_CODE, RDC_DEPARTMENT) VALUES ('H-RD1', 'HREFDRONE', 'H-RH1', 'HREFDEPT')")
    End Sub

    ''' <summary>Each look-up lists the doctors (departments) it keeps, as the link its page script takes, and not the others.</summary>
    <Theory>
    <InlineData("EMR-GetDoctor", "Word=HDR", "InsertDoctor('HDRALPHA','H-D1','Y');", "H-D8")>
    <InlineData("EMR-GetDoctor", "Word=HDR", "InsertDoctor('HDRBRAVO','H-D2','N');", "H-D4")>
    <InlineData("EMR-GetDoctor", "Word=HDR&DoCode=H-D3", "InsertDoctor('HDRECHO','H-D5','N');", "H-D1")>
    <InlineData("EMR-GetDoctor", "Word=HDR&dpcode=H-DP2", "InsertDoctor('HDRCHARLIE','H-D3','N');", "H-D1")>
    <InlineData("EMR-GetDoctor", "Word=HDR&Callfrom=PB", "InsertDoctor('HDRALPHA','H-D1','Y');", "H-D2")>
    <InlineData("EMR-GetDoctor", "Word=HDR&Callfrom=BE", "InsertDoctor('HDRALPHA','H-D1','Y');", "H-D2")>
    <InlineData("EMR-GetDoctor", "Word=HDR&VstType=OP&Favourite=Y", "InsertDoctor('HDRALPHA','H-D1','Y');", "H-D7")>
    <InlineData("EMR-GetDoctor", "Word=HDR&ReqDoCode=H-D1&ctrlId=txtDoc", "InsertDoctor('HDRGOLF','txtDoc','H-D7','N');", "H-D1")>
    <InlineData("NS-GetDoctorList", "Word=HDRB&ReqDoCode=H-D2", "InsertDoctor('HDRBRAVO','H-D2','N');", "H-D1")>
    <InlineData("BB-GetDoctor", "Word=HDRH", "InsertDoctor('HDRHOTEL','HDEPTCARDIO','H-D8');", "H-D1")>
    <InlineData("BB-GetDoctor", "Word=HDR&dpcode=H-DP2", "InsertDoctor('HDRCHARLIE','HDEPTNEURO','H-D3');", "H-D1")>
    <InlineData("EMR-ActiveGetDoctor", "Word=HDR", "InsertDoctor('HDRHOTEL','H-D8');", "H-D4")>
    <InlineData("EMR-GetOPNotesDoctor", "Word=HDR&Dept=H-DP2", "InsertDoctor('HDRCHARLIE','H-D3');", "H-D1")>
    <InlineData("EMR-GetOPNotesDoctor", "Word=HDR&SurCode=H-D1,H-D2", "InsertDoctor('HDRHOTEL','H-D8');", "H-D1")>
    <InlineData("EMR-GetOPNotesDoctor", "Word=HDR&Anasthcode=H-D5", "InsertDoctor('HDRFOXTROT','H-D6');", "H-D1")>
    <InlineData("EMR-GetOPNotesDoctor", "Word=hdr&Anasthetist=Y", "InsertDoctor('HDRGOLF','H-D7');", "H-D1")>
    <InlineData("CD-GetUserWiseDoctorList", "UserCode=H-U1&Filter=HDR&MHCode=H-HO1", "InsertDoctor('HDRECHO','H-D5');", "H-D3")>
    <InlineData("CR_ERDoctors", "Word=HDR&CallFrom=ER", "InsertERDoctors('HDRCHARLIE','HDR','H-D3');", "H-D1")>
    <InlineData("EMR_RadDoctorList", "Filter=HDR", "InsertDoctor('HDRFOXTROT');", "HDRALPHA")>
    <InlineData("EMR-Physiotherapists", "Word=HDR&UserCode=H-U1", "InsertphysioDoctor('HDRECHO','H-D5');", "H-D1")>
    <InlineData("EMR_ExternalDoctorList", "Word=HREFDR", "InsertDoctor('HREFDRONE','H-RD1');", "H-D1")>
    <InlineData("EMR-GetDoctorAndDepartmentList", "Word=HDRALPHA", "InsertDoctor('HDRALPHA','H-D1','HDEPTCARDIO','H-DP1');", "H-D2")>
    <InlineData("EMR-GetDepartment", "Word=HDEPT", "InsertDepartment('H-DP2','HDEPTNEURO');", "H-DP3")>
    <InlineData("EMR-GetDepartment", "Word=HDEPT&Favourite=Y", "InsertDepartment('H-DP1','HDEPTCARDIO');", "H-DP2")>
    <InlineData("EMR-GetDepartment", "Word=HQDEPT", "InsertDepartment('H-DP4','HQDEPT WOMEN\u0027S &amp; KIDS');""><span style='color:red'>HQDEPT</span> WOMEN&#39;S &amp; KIDS</a>", "H-DP1")>
    <InlineData("EMR-GetAllDepartment", "Word=HDEPT", "InsertDepartment('H-DP3','HDEPTEMPTY');", "H-DP9")>
    <InlineData("EMR-GetAllDepartmentListRefReq", "Word=HDEPT&MhCode=H-HO1", "InsertDepartment('H-DP1','HDEPTCARDIO');", "H-DP3")>
    Public Sub LookupListsTheDoctorsItKeeps(ByVal reqType As String, ByVal query As String, ByVal expected As String, ByVal absent As String)
        ' Every row signs in as H-U1 at H-HO1 with doctor H-D1. The absent value is a doctor or
        ' department code, or a name for the radiologist list; for example, the first row expects
        ' H-D8 to be missing.
        Using client = app.SignedInClient("H-U1", "H-HO1", "H-D1")
            Dim answer As String = app.Ask(client, reqType, query)
            Assert.Contains(expected, answer)
            Assert.DoesNotContain(absent, answer)
        End Using
    End Sub

    <Fact>
    public Sub UserWiseDoctorListSaysWhenTheUserHasNone()
        Using client = app.SignedInClient("H-U1", "H-HO1", "H-D1")
            ' The session stays H-U1's, but the query asks for H-U9, who has no USER_DOCTOR rows.
            ' The answer is expected to carry the no-doctors text.
            Assert.Contains("No Doctors Found", app.Ask(client, "CD-GetUserWiseDoctorList", "UserCode=H-U9&Filter=HDR"))
        End Using
    End Sub

End Class
