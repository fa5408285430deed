''' <summary>
''' The Jet database stand-in as the program's own start-up and DataLab routines use it.
''' </summary>
Public Class JetTests
    <Fact>
    Public Sub YearChangeListsTheMeetingDays()
        Dim app As String = TestApp.Fresh()
        Dim f As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main
        Module6.subSetConst()
        Module6.setCmb()
        ' Last year is used so that it is among the years setCmb puts in cmbTarZyo.
        Dim y As Integer = Now.Year - 1
        ' The rows go in out of date order (0308 before 0307); the list below comes out by date,
        ' with codes 09 and 06 named 阪神 and 中山.
        AddRow(app & "/narbase.dat", "INSERT INTO T_kaisai (Year, MonthDay, JyoCD, Kaiji, Nichiji) VALUES (?, ?, ?, ?, ?)", CStr(y), "0308", "09", "01", "04")
        AddRow(app & "/narbase.dat", "INSERT INTO T_kaisai (Year, MonthDay, JyoCD, Kaiji, Nichiji) VALUES (?, ?, ?, ?, ?)", CStr(y), "0307", "06", "02", "03")

        ' Choosing the year fills ComboBox1 with that year's meeting days.
        f.cmbTarZyo.SelectedIndex = f.cmbTarZyo.Items.IndexOf(y)

        ' Indexed by DayOfWeek, which counts from Sunday as 0.
        Dim youbi As String = "日月火水木金土"
        Dim d1 As New Date(y, 3, 7), d2 As New Date(y, 3, 8)
        Assert.Equal(New Object() {
            d1.ToString("yyyy\/MM\/dd") & "(" & youbi(d1.DayOfWeek) & ")-中山",
            d2.ToString("yyyy\/MM\/dd") & "(" & youbi(d2.DayOfWeek) & ")-阪神"}, f.ComboBox1.Items.Cast(Of Object).ToArray())
    End Sub

    <Fact>
    Public Sub DataLabRacesBecomeOneKaisaiRowPerDayAndCourse()
        Dim app As String = TestApp.Fresh()
        Dim sql As String = "INSERT INTO RACE (RecordSpec, DataKubun, MakeDate, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"
        ' Two races on the same day and course, plus one on another day, with DataKubun 2 and 1.
        AddRow(app & "/JraVanDB.mdb", sql, "RA", "2", "20250301", "2025", "0307", "06", "02", "03", "01")
        AddRow(app & "/JraVanDB.mdb", sql, "RA", "2", "20250301", "2025", "0307", "06", "02", "03", "02")
        AddRow(app & "/JraVanDB.mdb", sql, "RA", "1", "20250301", "2025", "0308", "09", "01", "04", "11")

        ' Read twice: the second read still leaves one row per day and course, not two.
        Module25.modKaisaiRead()
        Module25.modKaisaiRead()

        Dim ds As New DataSet
        Dim cn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & app & "/kaisai.mdb")
        Call New OleDb.OleDbDataAdapter("SELECT R_code, Year02, MonthDay, JyoCD, Kaiji, Nichiji FROM kaisai ORDER BY R_code", cn).Fill(ds, "kaisai")
        Dim rows = ds.Tables("kaisai").Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray)).ToArray()
        ' R_code joins JyoCD, Year and MonthDay, so 06, 2025 and 0307 give 0620250307.
        Assert.Equal({"0620250307,2025,0307,06,02,03", "0920250308,2025,0308,09,01,04"}, rows)
    End Sub
End Class
