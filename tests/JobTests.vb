Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows.Forms
Imports MicroFour.StrataFrame.Business
Imports MicroFour.StrataFrame.DataFactory
Imports Npgsql
Imports Xunit

''' <summary>
''' One test a job of shared/JOBS.md, on rows of their own in the Sample database: three companies, the
''' first in TX, the second in CA and the third with no state, and a TX state row.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Tests CompanyBO and StateBO against the Sample database on PostgreSQL, one test per job. The
    ''' constructor empties Company and State and inserts the same three companies and one state, so
    ''' each test starts from these rows. The Execute and FilledCompanies helpers reach the database
    ''' through DataSource.Connect and FillDataTable. The tests check field reads and writes,
    ''' navigation, the current company's state, bound text boxes, field security, broken rules and
    ''' new-row defaults.
    ''' </summary>
    Public Sub New()
        ' Truncating first keeps rows left by earlier tests or runs from mixing with these.
        Execute("TRUNCATE Company, State")
        ' VALUES has no column list, so each call's arguments must follow the table's column
        ' order.
        Const Company As String = "INSERT INTO Company VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)"
        Execute(Company, 1, "C1", "Acme", "1 Main", "Suite 2", "Austin", "TX", "73301")
        Execute(Company, 2, "C2", "Bolt", "9 Pine", "", "Fresno", "CA", "93650")
        ' DBNull.Value gives the third company a null state, the case where State is expected to
        ' stay empty.
        Execute(Company, 3, "C3", "Cole", "3 Elm", "", "Reno", DBNull.Value, "89501")
        Execute("INSERT INTO State VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", 10, "TX", "Texas", "73301", "79999", "53")
    End Sub

    Private Shared Sub Execute(ByVal Sql As String, ByVal ParamArray Values() As Object)
        Using connection As NpgsqlConnection = DataSource.Connect("Sample", "dbo"), command As New NpgsqlCommand(Sql, connection)
            For i As Integer = 0 To Values.Length - 1
                command.Parameters.AddWithValue("p" & i, Values(i))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function FilledCompanies() As CompanyBO
        Dim companies As New CompanyBO
        ' The SqlCommand only carries the SQL text; the fill copies that text and its parameters
        ' into an NpgsqlCommand, so no SQL Server connection is made.
        companies.FillDataTable(New SqlCommand("SELECT * FROM Company"))
        Return companies
    End Function

    <Fact>
    Public Sub Job1_ProgramOpensForm1AndEndsWhenItCloses()
        Dim title As String = Nothing
        ' The program's message loop blocks, so it runs on a thread of its own; Windows Forms
        ' needs that thread to be STA.
        Dim program As New Thread(
            Sub()
                ' Added before the entry point starts the loop. Idle events raised before Form1
                ' opens return at once; after that the handler records Form1's title and closes
                ' it, which should end the loop and the thread.
                AddHandler Application.Idle, Sub()
                                                 Dim main As Form1 = Application.OpenForms.OfType(Of Form1)().FirstOrDefault()
                                                 If main Is Nothing Then Return
                                                 title = main.Text
                                                 main.Close()
                                             End Sub
                GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
            End Sub)
        program.SetApartmentState(ApartmentState.STA)
        program.Start()
        ' The timeout makes a program that never ends fail the test instead of hanging it.
        Assert.True(program.Join(30000), "the program did not end when Form1 closed")
        Assert.Equal("Form1", title)
    End Sub

    <Fact>
    Public Sub Job2_CompanyFieldsReadWriteAndMove()
        Dim companies As CompanyBO = FilledCompanies()
        Assert.Equal({"1", "C1", "Acme", "1 Main", "Suite 2", "Austin", "73301"},
                     {CStr(companies.CompanyMasterID), companies.CompanyID, companies.CompanyName, companies.AddressLine1, companies.AddressLine2, companies.City, companies.ZipCode})
        companies.City = "Dallas"
        Assert.Equal("Dallas", companies.City)
        companies.Navigate(1)
        Assert.Equal("Bolt", companies.CompanyName)
        companies.City = "Clovis"
        ' Deleting after the edit: City then reads Fresno, the value the fill loaded and accepted,
        ' not the unsaved Clovis.
        companies.CurrentRow.Delete()
        Assert.Equal("Fresno", companies.City)
    End Sub

    <Fact>
    Public Sub Job3_FillLoadsTheCompanysState()
        Dim companies As CompanyBO = FilledCompanies()
        ' The same StateBO is checked after each refill, so a refill of companies has to reload
        ' this object rather than replace it.
        Dim state As StateBO = companies.State
        Assert.Equal(1, state.Count)
        Assert.Equal("Texas", state.StateName)
        Assert.Equal("73301", state.ZipCodeLowest)
        ' A refill with no company, or with a company of no state, leaves the state empty.
        companies.FillDataTable(New SqlCommand("SELECT * FROM Company WHERE CompanyMasterID = 0"))
        Assert.Equal(0, state.Count)
        ' Company 3 has a null state, so no State row matches.
        companies.FillDataTable(New SqlCommand("SELECT * FROM Company WHERE CompanyMasterID = 3"))
        Assert.Equal(0, state.Count)
    End Sub

    <Fact>
    Public Sub Job4_MovingKeepsTheStateOfTheCurrentCompany()
        Dim companies As CompanyBO = FilledCompanies()
        companies.Navigate(1)
        ' Bolt is in CA, which has no State row.
        Assert.Equal(0, companies.State.Count)
        companies.Navigate(0)
        Assert.Equal("Texas", companies.State.StateName)
        companies.Navigate(2)
        Assert.Equal(0, companies.State.Count)
    End Sub

    <Fact>
    Public Sub Job5_StateReadsAndWritesItsFields()
        Dim states As New StateBO
        states.FillDataTable(New SqlCommand("SELECT * FROM State"))
        Assert.Equal({"10", "TX", "Texas", "73301", "79999", "53"},
                     {CStr(states.StateMasterID), states.State, states.StateName, states.ZipCodeLowest, states.ZipCodeHighest, states.TrailerLength})
        states.TrailerLength = "48"
        Assert.Equal("48", states.TrailerLength)
    End Sub

    <Fact>
    Public Sub Job6_BoundTextBoxesGoThroughTheFieldDescriptors()
        Dim companies As CompanyBO = FilledCompanies()
        Dim name As New TextBox, stateName As New TextBox
        Using window As New Form
            window.Controls.AddRange({name, stateName})
            window.Show()
            ' The binding finds CompanyName through TypeDescriptor, where the provider registered
            ' by the BusinessLayer constructor returns the field descriptor.
            name.DataBindings.Add("Text", companies, "CompanyName")
            stateName.DataBindings.Add("Text", companies.State, "StateName")
            Assert.IsAssignableFrom(Of FieldPropertyDescriptor)(TypeDescriptor.GetProperties(companies)("CompanyName"))
            Assert.Equal("Acme", name.Text)
            Assert.Equal("Texas", stateName.Text)
            name.Text = "Acme Ltd"
            ' Pushes the typed text into the current row at once instead of waiting for
            ' validation.
            name.DataBindings(0).WriteValue()
            Assert.Equal("Acme Ltd", companies.CurrentRow("CompanyName"))
            ' A deleted row reads its loaded value through the binding as well.
            companies.CurrentRow.Delete()
            ' Reloads the text from the row that has just been deleted.
            name.DataBindings(0).ReadValue()
            Assert.Equal("Acme", name.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Job7_FieldSecurityAsksTheTypedHandler()
        Dim companies As New CompanyBO
        Dim asked As CompanyBO.CompanyBOFieldNames
        ' CanEditField builds args of the type from GetFieldSecurityEventArgsType and parses
        ' "City" into the field enum before raising the event.
        AddHandler companies.CheckFieldSecurity, Sub(e)
                                                     asked = e.FieldToCheck
                                                     e.Allowed = False
                                                 End Sub
        Assert.False(companies.CanEditField("City"))
        Assert.Equal(CompanyBO.CompanyBOFieldNames.City, asked)

        Dim states As New StateBO
        Dim stateAsked As StateBO.StateBOFieldNames
        AddHandler states.CheckFieldSecurity, Sub(e) stateAsked = e.FieldToCheck
        ' No handler denies the field, so Allowed keeps its default of True.
        Assert.True(states.CanEditField("StateName"))
        Assert.Equal(StateBO.StateBOFieldNames.StateName, stateAsked)
    End Sub

    Private Class RuledCompanyBO
        Inherits CompanyBO

        ''' <summary>
        ''' CheckRules clears BrokenRules before raising CheckRulesOnCurrentRow, so each check
        ''' starts empty.
        ''' </summary>
        Private Sub CheckCity(ByVal e As CheckRulesEventArgs) Handles Me.CheckRulesOnCurrentRow
            If City = "" Then AddBrokenRule(CompanyBOFieldNames.City, "City is required")
            ' The key form stores the key itself, "ZipRequired", as the entry's text.
            If ZipCode = "" Then AddBrokenRuleByKey("ZipCode", "ZipRequired")
        End Sub
    End Class

    <Fact>
    Public Sub Job8_RulesAreRecordedAndClearedAndNewRowsGetDefaults()
        Dim companies As New RuledCompanyBO
        companies.FillDataTable(New SqlCommand("SELECT * FROM Company"))
        companies.City = ""
        companies.ZipCode = ""
        Assert.False(companies.CheckRules())
        Assert.Equal("City is required", companies.BrokenRules("City"))
        Assert.Equal("ZipRequired", companies.BrokenRules("ZipCode"))
        companies.City = "Austin"
        companies.ZipCode = "73301"
        ' With both fields set again, the cleared dictionary gets no new entries.
        Assert.True(companies.CheckRules())
        Assert.Empty(companies.BrokenRules)

        Dim states As New StateBO
        Dim defaulted As Boolean = False
        AddHandler states.SetDefaultValues, Sub() defaulted = True
        ' The row is added but not accepted, so its state stays Added.
        states.NewRow()
        Assert.True(defaulted)
        Assert.Equal(DataRowState.Added, states.CurrentRow.RowState)
    End Sub

End Class
