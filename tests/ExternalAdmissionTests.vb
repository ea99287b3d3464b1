Imports Xunit

Public Class ExternalAdmissionTests
    <Fact>
    Public Sub AReferralIsFoundOnItsDateUntilItIsCancelled()
        Dim oSite As New Site
        Dim sPtNo As String = Site.NewCode("P")
        ' Dates are sent as dd/MM/yyyy, the form the page method parses.
        Dim Check = Function(sDate As String) oSite.ParamData("EMR_CheckRefrerrd", "Doc_Code", "D1", "PT_No", sPtNo, "Visit_Date", sDate)
        Dim sSlno As String = oSite.ParamData("EMR_ExtAdmissionSave", "Visit_No", "V1", "Doc_Code", "D1", "Admit_Date", "16/12/2026", "RefDoc_Code", "E1", "PT_No", sPtNo, "Visit_Date", "15/12/2026")
        ' The referral is looked up by visit date, the 15th, not by the admit date, the 16th, so
        ' the day before finds nothing.
        Assert.Equal({"Y", "N"}, {Check("15/12/2026"), Check("14/12/2026")})
        Dim Cancel = Function(sAdmitSlno As String) oSite.ParamData("ExternalAdmisionCancel", "PtNo", sPtNo, "VisitNo", "V1", "AdmitSlno", sAdmitSlno, "DocCode", "D1", "RefDocCode", "E1")
        ' An empty serial fails the cancel and answers "False"; the real serial answers "True".
        Assert.Equal({"False", "True"}, {Cancel(""), Cancel(sSlno)})
        ' A cancelled referral is no longer found on its date.
        Assert.Equal("N", Check("15/12/2026"))
    End Sub

    <Fact>
    Public Sub EmpanelledAdmitStoresTheAdmission()
        Dim sPtNo As String = Site.NewCode("P")
        ' Posting only the patient number makes the admit fail, and the answer is "False".
        Assert.Equal("False", New Site().ParamData("EmpanellledAdmit", "PTNo", sPtNo))
        Call New Site().ParamData("EmpanellledAdmit", "PTNo", sPtNo, "DocCode", "E1", "RefDocode", "D1", "DayAge", "3", "MonthAge", "2", "YearAge", "41",
                                  "Admdate", "15/12/2026 10:30 PM", "BedNo", "B12", "Remarks", "Chest pain", "VSCSlno", "VSC5")
        ' "10:30 PM" is stored as 22:30. Each posted field lands in its own column.
        Assert.Equal("2026-12-15 22:30:00|3|2|41|B12|Chest pain|VSC5", Site.Sql("SELECT concat_ws('|', ADMIT_DATE, DAY_AGE, MONTH_AGE, YEAR_AGE, BED_NO, REMARKS, VSC_SLNO) FROM EXT_ADMISSION WHERE PT_NO = $1", sPtNo))
    End Sub
End Class
