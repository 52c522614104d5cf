' One test a job of the two controls, then the rules that the jobs rest on, all through the started
' example page. Each test works on its own voucher (acmNo) in the test year.
Imports Npgsql
Imports Xunit
Imports UI.TrlMixPay.Tests.Browser

''' <summary>
''' Each test drives the example page through Browser and checks both what the page shows and,
''' through Sql, what PostgreSQL holds. Sql goes straight to PostgreSQL, so seeding and counting do
''' not pass through the page or the TDS listener. Every test first clears or seeds its own voucher
''' number in TestYear, which leaves it independent of earlier runs and of the other tests. Seed
''' writes one travel line, two expense lines and one rate, and several tests compare the page
''' against those stored numbers. A test may run several clicks in sequence, because each click
''' posts the form of the page that the previous click returned.
''' </summary>
Public Class ControlsTests

    Private Shared ReadOnly strPg As String = If(Environment.GetEnvironmentVariable("PG_CONNECTION"), "Host=/var/run/postgresql;Database=trlmixpay;Username=root")

    ''' <summary>
    ''' The values bind in order to $1, $2 and so on, and the first column of the first row is
    ''' returned, or Nothing when there is no row.
    ''' </summary>
    Private Shared Function Sql(ByVal parSql As String, ParamArray parValues As Object()) As Object
        Using objCn As New NpgsqlConnection(strPg)
            objCn.Open()
            Using objCmd As New NpgsqlCommand(parSql, objCn)
                For Each objValue As Object In parValues
                    objCmd.Parameters.Add(New NpgsqlParameter With {.Value = objValue})
                Next
                Return objCmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' This is the number the page is expected to give a new travel line in the test year: the
    ''' highest stored number plus one, or 1 when the year has none.
    ''' </summary>
    Private Shared Function NextTrlNo() As Integer
        Return CInt(Sql("select coalesce(max(acpTrlNo),0)+1 from actPayTrl where acmYear=$1", TestYear))
    End Function

    ''' <summary> How many rows of voucher acmNo and line trlNo the three tables hold </summary>
    Private Shared Function Stored(ByVal parAcmNo As Integer, ByVal parTrlNo As Integer) As Long
        ' Rates are keyed by year and line number only, so the line number is needed to count the
        ' rate alongside the voucher's own rows.
        Return CLng(Sql("select (select count(*) from actPayTrl where acmYear=$1 and acmNo=$2) + (select count(*) from actPayDtlTrl where acmYear=$1 and acmNo=$2)" &
                        " + (select count(*) from actPayTrlExchangeRate where acmYear=$1 and acpTrlNo=$3)", TestYear, parAcmNo, parTrlNo))
    End Function

    ''' <summary> Removes what an earlier run left of voucher acmNo </summary>
    Private Shared Sub Clear(ByVal parAcmNo As Integer)
        ' Rates go first, because their subquery finds the line numbers through the voucher's
        ' actPayTrl rows, which are deleted last.
        Sql("delete from actPayTrlExchangeRate where acmYear=$1 and acpTrlNo in (select acpTrlNo from actPayTrl where acmYear=$1 and acmNo=$2)", TestYear, parAcmNo)
        Sql("delete from actPayDtlTrl where acmYear=$1 and acmNo=$2", TestYear, parAcmNo)
        Sql("delete from actPayTrl where acmYear=$1 and acmNo=$2", TestYear, parAcmNo)
    End Sub

    ''' <summary> Stores voucher acmNo's travel line, two expense lines and the rate 30.5; returns the line number </summary>
    Private Shared Function Seed(ByVal parAcmNo As Integer) As Integer
        Clear(parAcmNo)
        Dim intTrlNo As Integer = NextTrlNo()
        Sql("insert into actPayTrl (acmYear,acmNo,acmNo1,acmTrlNo,acpTrlNo,acpPayYear,acpPayNo,acpPayNoPrv,acpTrlDepName,acpTrlMoney)" &
            " values ($1,$2,0,0,$3,$1,8,7,'會計室',4205)", TestYear, parAcmNo, intTrlNo)
        Sql("insert into actPayDtlTrl (acmYear,acpTrlNo,acdNo,acmNo,acmNo1,acpPayYear,acpPayNoPrv,acmTrlNo,acdTrlTAir,acdTrlAllowanceCrnMoney,acdMoney)" &
            " values ($1,$3,1,$2,0,$1,7,0,3000,10,3305), ($1,$3,2,$2,0,$1,7,0,900,0,900)", TestYear, parAcmNo, intTrlNo)
        Sql("insert into actPayTrlExchangeRate (acmYear,acmTrlNo,acpTrlNo,aceNo,aceCrnCode,aceCrnName,aceMoney) values ($1,0,$2,1,'01','美金',30.5)", TestYear, intTrlNo)
        Return intTrlNo
    End Function

    Private Shared Sub AssertSeedShown(ByVal parPage As Browser)
        Assert.Equal("會計室", parPage.Value("UCTrl$ctl_AcpTrlDepName"))
        Assert.Equal(2, parPage.RowCount())
        Assert.Equal("3000.00", parPage.Value(Row(1, "acdTrlTAir")))
        Assert.Equal("30.5000", parPage.Value("UCDtl$ctl_aceMoney"))
        Assert.True(parPage.IsLocked("UCTrl$ctl_AcpTrlDepName") AndAlso parPage.IsLocked(Row(1, "acdTrlTAir")) AndAlso parPage.IsLocked("UCDtl$ctl_aceMoney"))
    End Sub

    <Fact>
    Public Sub View_ShowsTheStoredLineItsExpenseLinesRateAndTotalLocked()
        Seed(1)
        Dim objPage As Browser = New Browser(1).Click("BtnView")
        AssertSeedShown(objPage)
        Assert.Equal("900.00", objPage.Value(Row(2, "acdMoney")))
        ' The total is 3305 + 900, shown with a thousands separator and no decimals.
        Assert.Equal("4,205", objPage.Value("UCDtl$ctl_TrlTotalMoney"))
    End Sub

    <Fact>
    Public Sub Add_StoresTheTravelLineTwoExpenseLinesAndTheRate()
        Clear(2)
        ' The number is read before Add, since Add is expected to propose exactly this next
        ' number.
        Dim strTrlNo As String = CStr(NextTrlNo())
        Dim objPage As Browser = New Browser(2).Click("BtnAdd")
        Assert.Equal(strTrlNo, objPage.Value("UCTrl$ctl_AcpTrlNo"))
        objPage.Click("UCDtl$BtnAddRow").Click("BtnSave", "UCTrl$ctl_AcpTrlEmpName", "王小明", "UCTrl$ctl_AcpTrlDateCount", "3", "UCDtl$ctl_aceMoney", "30.5",
                                               Row(1, "acdTrlTAir"), "1000", Row(1, "acdTrlAllowanceCrnMoney"), "10.3", Row(2, "acdTrlStay"), "2000")
        Assert.Empty(objPage.Alerts())
        objPage = New Browser(2).Click("BtnView")
        Assert.Equal(strTrlNo, objPage.Value("UCTrl$ctl_AcpTrlNo"))
        Assert.Equal("王小明", objPage.Value("UCTrl$ctl_AcpTrlEmpName"))
        Assert.Equal("3", objPage.Value("UCTrl$ctl_AcpTrlDateCount"))
        Assert.Equal("1314.00", objPage.Value(Row(1, "acdMoney")))
        Assert.Equal("2000.00", objPage.Value(Row(2, "acdMoney")))
        Assert.Equal("30.5000", objPage.Value("UCDtl$ctl_aceMoney"))
        Assert.Equal("3,314", objPage.Value("UCDtl$ctl_TrlTotalMoney"))
    End Sub

    <Fact>
    Public Sub Add_StoresTheExpenseLinesUnderTheSubAccountGivenAtSave()
        Clear(10)
        Dim objPage As Browser = New Browser(10).Click("BtnAdd")
        objPage.Click("BtnSave", "TxtAcmNo1", "1", Row(1, "acdTrlStay"), "700")
        Assert.Empty(objPage.Alerts())
        ' Browser sends its key fields, TxtAcmNo1 "0" among them, before these changes, so this
        ' "1" replaces it on the first click.
        objPage = New Browser(10).Click("BtnView", "TxtAcmNo1", "1")
        Assert.Equal(1, objPage.RowCount())
        Assert.Equal("700.00", objPage.Value(Row(1, "acdMoney")))
    End Sub

    <Fact>
    Public Sub AddRows_AddsTheQuantityOrCopiesOfTheLastLine()
        Clear(3)
        Dim objPage As Browser = New Browser(3).Click("BtnAdd").Click("UCDtl$BtnAddRow", "UCDtl$TBRowQty", "2", Row(1, "acdTrlStay"), "500")
        Assert.Equal(3, objPage.RowCount())
        Assert.Equal("500", objPage.Value(Row(1, "acdTrlStay")))
        objPage.Click("UCDtl$BtnAddRow", "UCDtl$TBRowQty", "1", "UCDtl$CBCopyLastData", "on", Row(3, "acdTrlTCar"), "120")
        Assert.Equal(4, objPage.RowCount())
        Assert.Equal("4", objPage.Value(Row(4, "acdNo")))
        Assert.Equal("120", objPage.Value(Row(4, "acdTrlTCar")))
    End Sub

    <Fact>
    Public Sub Edit_StoresTheChangedLineAmountRateAndADeletedLine()
        Seed(5)
        Dim objPage As Browser = New Browser(5).Click("BtnView").Click("BtnEdit")
        Assert.False(objPage.IsLocked("UCTrl$ctl_AcpTrlDepName"))
        objPage.Click("BtnSave", "UCTrl$ctl_AcpTrlDepName", "人事室", "UCDtl$ctl_aceMoney", "31", Row(1, "acdTrlTAir"), "3200", Row(2, "Del"), "on")
        objPage = New Browser(5).Click("BtnView")
        Assert.Equal("人事室", objPage.Value("UCTrl$ctl_AcpTrlDepName"))
        Assert.Equal(1, objPage.RowCount())
        Assert.Equal("3510.00", objPage.Value(Row(1, "acdMoney")))
        Assert.Equal("31.0000", objPage.Value("UCDtl$ctl_aceMoney"))
    End Sub

    <Fact>
    Public Sub Delete_RemovesTheTravelLineItsExpenseLinesAndRate()
        Dim intTrlNo As Integer = Seed(6)
        Dim objPage As Browser = New Browser(6).Click("BtnView").Click("BtnDelete")
        ' After the delete the page shows an empty form, and Stored confirms that all three tables
        ' lost their rows.
        Assert.Equal("", objPage.Value("UCTrl$ctl_AcpTrlDepName"))
        Assert.Equal(0, objPage.RowCount())
        Assert.Equal(0L, Stored(6, intTrlNo))
    End Sub

    <Fact>
    Public Sub Cancel_ShowsTheStoredValuesAgainAfterTypingInEditOrAdd()
        Seed(7)
        Dim objPage As Browser = New Browser(7).Click("BtnView").Click("BtnEdit")
        AssertSeedShown(objPage.Click("BtnCancel", "UCTrl$ctl_AcpTrlDepName", "改了", "UCDtl$ctl_aceMoney", "99", Row(1, "acdTrlTAir"), "1"))
        ' Cancel in add mode is expected to bring back the stored line, not an empty form.
        AssertSeedShown(objPage.Click("BtnAdd").Click("BtnCancel", "UCTrl$ctl_AcpTrlDepName", "新的", Row(3, "acdTrlTAir"), "5"))
    End Sub

    <Fact>
    Public Sub AddRows_HoldsTheQuantityToOneToTen()
        Clear(4)
        ' A quantity of 0 is raised to 1, giving 2 lines, and 25 is lowered to 10, so 2 + 10 = 12
        ' lines.
        Dim objPage As Browser = New Browser(4).Click("BtnAdd").Click("UCDtl$BtnAddRow", "UCDtl$TBRowQty", "0")
        Assert.Equal("1", objPage.Value("UCDtl$TBRowQty"))
        Assert.Equal(2, objPage.RowCount())
        objPage.Click("UCDtl$BtnAddRow", "UCDtl$TBRowQty", "25")
        Assert.Equal("10", objPage.Value("UCDtl$TBRowQty"))
        Assert.Equal(12, objPage.RowCount())
    End Sub

    ''' <summary>
    ''' Each line's money rounds its allowance times the rate, and the last line takes the difference to the
    ''' rounded column totals; a blank rate is saved as 1.
    ''' </summary>
    <Fact>
    Public Sub Save_RoundsEachLineLetsTheLastTakeTheDifferenceAndSavesABlankRateAsOne()
        Clear(8)
        Dim objPage As Browser = New Browser(8).Click("BtnAdd").Click("UCDtl$BtnAddRow")
        objPage.Click("BtnSave", "UCDtl$ctl_aceMoney", "", Row(1, "acdTrlAllowanceCrnMoney"), "0.5", Row(2, "acdTrlAllowanceCrnMoney"), "0.5")
        Assert.Equal("0.00", objPage.Value(Row(1, "acdMoney")))
        Assert.Equal("1.00", objPage.Value(Row(2, "acdMoney")))
        Assert.Equal("1", objPage.Value("UCDtl$ctl_TrlTotalMoney"))
        Assert.Equal("1.0000", objPage.Value("UCDtl$ctl_aceMoney"))
    End Sub

    <Fact>
    Public Sub Save_WithNoLinesShowsTheMessageAndStoresNothing()
        Clear(9)
        Dim objPage As Browser = New Browser(9).Click("BtnAdd")
        Dim intTrlNo As Integer = CInt(objPage.Value("UCTrl$ctl_AcpTrlNo"))
        ' Deleting the only line leaves no data to collect, so the save is expected to alert and
        ' store nothing under the proposed line number.
        objPage.Click("BtnSave", "UCTrl$ctl_AcpTrlDepName", "會計室", Row(1, "Del"), "on")
        Assert.Equal({"資料收集器並沒有收集到資料。"}, objPage.Alerts())
        Assert.Equal(0L, Stored(9, intTrlNo))
    End Sub

End Class
