Imports System.Resources
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Pririnex.Utility.DateTimeSuit
Imports System.Web.SessionState.HttpSessionState
Imports System.IO
''' <summary>
''' Each first visit with an ID runs a fixed sequence: create or upgrade the shared CommonPDabir
''' database, load the year list and its registry entries, hide every panel, and copy the
''' SystemSettings values into the settings controls. After that, each button shows one panel or
''' writes to the registry, creates or drops a database, or saves settings, and reloads the list
''' with FillForm when entries change.
''' </summary>
Public Class Management
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents btnRepair As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnDefineDabirkhane As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnSetting As Global.System.Web.UI.WebControls.Button
    Protected WithEvents hdnShowMsg As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblMsg As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label32 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DrpDnYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstDabirkhane As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDatabaseName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblYear As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtYear As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnDel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnTransfer1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblMsgDabirkhane As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlDabirkhane As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlRepair As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblRefreshTime As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtRefreshTime As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblslogan As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtslogan As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbOldYearSabt As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbSearchDateLimit As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbInputSabtWithoutImage As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label33 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbDocDateDirection As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbShekleMatn As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbFreeNumber As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbTmpOutputNumber As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbHourInLetter As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnOkSetting As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblSetting As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlSetting As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' MyConnNew is reassigned several times inside CreateCommonPdabir, and strSql is shared
    ''' scratch text that most handlers overwrite before each statement.
    ''' </summary>
    Dim MyConnMaster, MyConnNew As SqlConnection
    Dim MyTrans As SqlTransaction
    Dim MyTransactionMaster, MyTransactionNew As SqlTransaction
    Dim MyMsg, strSql, CurrentDatabase, ErrMsg As String
    Dim strConnection As String
    ''' <summary>
    ''' Starts False for every request because a new page instance is built per request;
    ''' UpdateSystemSetting sets it when any column update throws, and btnOkSetting reads it once
    ''' all updates have run.
    ''' </summary>
    Dim SettingSaveFailed As Boolean
    ''' <summary>
    ''' Sets up the page on its first load and sends no-cache headers on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Request("ID") searches the query string, form, cookies and server variables, so a
        ' request carrying no ID anywhere skips everything below, including the no-cache header.
        If Page.Request("ID") Is Nothing Then
            Exit Sub
        End If
        ' On postbacks this is the only date assignment; on the first load it is replaced again
        ' after CreateCommonPdabir.
        FCurrentDate = DateTimeUtil.GetPersianShortDateString(Date.Now)
        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        hdnShowMsg.Value = ""

        If Not IsPostBack Then

            '---------------- Register Comming Form Open to Shmoré Qaböl
            GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "")
            ' Runs before any read of CommonPDabir, so the Dabirkhane and SystemSettings tables
            ' that later queries use exist even on a fresh server.
            CreateCommonPdabir()
            FCurrentDate = DateTimeUtil.GetCurrentFarsiDate()
            '------------------------------------------------------
            txtYear.Text = CurrentYear
            ' Later handlers such as FillForm, btnOkSetting and UpdateSystemSetting use this
            ' connection, which points at the shared CommonPDabir catalog.
            SecurityConnectionString = "uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= CommonPDabir;Data Source=" & DatabaseServerAdd
            ' DISTINCT gives one entry per registered year, and DESC puts the newest year at index
            ' 0.
            strSql = "select distinct Year from Dabirkhane order by Year  desc"
            GlUtils.Bind2ComboList(SecurityConnectionString, DrpDnYear, strSql, "Year", "", False)
            If DrpDnYear.Items.Count > 1 Then DrpDnYear.SelectedIndex = 0

            ' FillForm filters on DrpDnYear.SelectedValue, so it has to run after the year list is
            ' bound and selected.
            FillForm()
            DisableAllPanel()

            ' Every setting read sits in one Try with an empty Catch, so the first failure stops
            ' the remaining controls from being set and leaves them at their markup defaults
            ' without showing an error.
            Try
                txtslogan.Text = GlUtils.ExecuteScalar("select OutputSlogan from SystemSettings", SecurityConnectionString).ToString
                txtRefreshTime.Text = GlUtils.ExecuteScalar("select RefreshTime from SystemSettings", SecurityConnectionString).ToString
                Dim ArzeshHa As Boolean
                Dim ArzeshNumber As Integer
                Dim OneZero As Integer
                ' Bit columns come back as Boolean and are mapped to 1 or 0 before matching. For
                ' example, True becomes 1, and FindByValue then looks for the item whose value is
                ' "1".
                ArzeshHa = GlUtils.ExecuteScalar("select OldYearSabtIsValid from SystemSettings", SecurityConnectionString)
                ArzeshNumber = CInt(IIf(ArzeshHa, 1, 0))
                ' If FindByValue finds no match, IndexOf returns -1 and indexing with -1 throws,
                ' which drops into the empty Catch.
                cmbOldYearSabt.Items(cmbFreeNumber.Items.IndexOf(cmbFreeNumber.Items.FindByValue(ArzeshNumber))).Selected = True


                ArzeshHa = GlUtils.ExecuteScalar("select HourInLetter from SystemSettings", SecurityConnectionString)
                ArzeshNumber = CInt(IIf(ArzeshHa, 1, 0))
                cmbHourInLetter.Items(cmbFreeNumber.Items.IndexOf(cmbFreeNumber.Items.FindByValue(ArzeshNumber))).Selected = True

                Dim IsSit As Boolean
                IsSit = GlUtils.ExecuteScalar("select InputSabtWithOutImage from SystemSettings", SecurityConnectionString)
                OneZero = CInt(IIf(IsSit, 1, 0))
                cmbInputSabtWithoutImage.Items(cmbFreeNumber.Items.IndexOf(cmbFreeNumber.Items.FindByValue(OneZero))).Selected = True

                ArzeshHa = GlUtils.ExecuteScalar("select TmpOutputNumberIsValid from SystemSettings", SecurityConnectionString)
                ArzeshNumber = CInt(IIf(ArzeshHa, 1, 0))
                cmbTmpOutputNumber.Items(cmbTmpOutputNumber.Items.IndexOf(cmbTmpOutputNumber.Items.FindByValue(ArzeshNumber))).Selected = True


                Dim ShekleMatn As Integer
                ' Default_ShekleMatn is an int column, so it goes through Cnv2Int and is matched
                ' directly rather than being mapped to 1 or 0.
                ShekleMatn = GlUtils.Cnv2Int(GlUtils.ExecuteScalar("select Default_ShekleMatn from SystemSettings", SecurityConnectionString))
                cmbShekleMatn.Items(cmbShekleMatn.Items.IndexOf(cmbShekleMatn.Items.FindByValue(ShekleMatn))).Selected = True

                ArzeshHa = GlUtils.ExecuteScalar("select FreeNumberIsValid from SystemSettings", SecurityConnectionString)
                ArzeshNumber = CInt(IIf(ArzeshHa, 1, 0))
                cmbFreeNumber.Items(cmbFreeNumber.Items.IndexOf(cmbFreeNumber.Items.FindByValue(ArzeshNumber))).Selected = True

                ArzeshHa = GlUtils.ExecuteScalar("select LimitInDateSearch from SystemSettings", SecurityConnectionString)
                ArzeshNumber = CInt(IIf(ArzeshHa, 1, 0))
                cmbSearchDateLimit.Items(cmbSearchDateLimit.Items.IndexOf(cmbSearchDateLimit.Items.FindByValue(ArzeshNumber))).Selected = True

                Dim ArzeshNum As Integer
                ArzeshNum = GlUtils.Cnv2Int(GlUtils.ExecuteScalar("select DocDateDirection from SystemSettings", SecurityConnectionString))
                cmbDocDateDirection.Items(cmbDocDateDirection.Items.IndexOf(cmbDocDateDirection.Items.FindByValue(ArzeshNum))).Selected = True

            Catch ex As Exception

            End Try

        End If
    End Sub
    ''' <summary>
    ''' Builds the CommonPDabir database and its tables, then adds or changes columns, and can
    ''' safely run again on a database that already exists.
    ''' </summary>
    Function CreateCommonPdabir() As Boolean
        ' With On Error Resume Next, each statement that fails is skipped and execution continues.
        ' A repeated CREATE DATABASE or CREATE TABLE, or an ALTER that adds an existing column,
        ' fails harmlessly, so the routine can run on every first page load.
        On Error Resume Next
        Dim MyCommand As New SqlCommand
        ' CREATE DATABASE must run against master, because the target catalog may not exist yet.
        MyConnNew = New SqlConnection("uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= master; Data Source=" & DatabaseServerAdd)
        MyConnNew.Open()
        strSql = "Create  DATABASE  CommonPDabir  COLLATE ARABIC_CI_AS"
        GlUtils.ExecuteNonQuery(MyConnNew, strSql, Nothing, 15)
        MyConnNew.Close()
        ' Reconnects to the new catalog so that the unqualified CREATE TABLE statements land in
        ' CommonPDabir and not in master.
        MyConnNew = New SqlConnection("uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog = CommonPDabir;Data Source=" & DatabaseServerAdd)
        MyConnNew.Open()
        MyCommand.Connection = MyConnNew
        MyCommand.CommandTimeout = 600
        ' DatabaseName is the primary key, so two registry rows cannot share a database name.
        ' btnSave_Click relies on this together with its own duplicate check.
        MyCommand.CommandText = "CREATE TABLE [dbo].[DabirKhane] ( [Year] [varchar](4)  NULL  ,[DatabaseName] [varchar](50) NOT NULL primary key ,[Dscr] [nvarchar] (50) COLLATE Arabic_CI_AS NULL ) ON [PRIMARY]"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "CREATE TABLE [dbo].[OnLineKarbar] ([Code] [int] NULL ,[Full_Name] [nvarchar] (80) COLLATE Arabic_CI_AS NULL ,[Time_In] [nvarchar] (10) COLLATE Arabic_CI_AS NULL ,[IPAdd] [nvarchar] (15) COLLATE Arabic_CI_AS NULL ) ON [PRIMARY]"

        MyCommand.ExecuteNonQuery()
        MyCommand.CommandText = "CREATE TABLE [dbo].[SystemSettings] ([InputSabtWithOutImage] [bit] NOT NULL  DEFAULT 0 ,[TmpOutputNumberIsValid] [bit] NOT NULL  DEFAULT 0 ,[OldYearSabtIsValid] [bit] NOT NULL  DEFAULT 0 ,[HourInLetter] [bit] NOT NULL  DEFAULT 0 ,[FreeNumberIsValid] [int] NOT NULL  DEFAULT 0 ,[RefreshTime] [int] NOT NULL DEFAULT 60,[Default_ShekleMatn] [int] NOT NULL DEFAULT 0,[LimitInDateSearch] [bit] NOT NULL  DEFAULT 0 ,[OutputSlogan] [Nvarchar] (140) NOT NULL  DEFAULT '' ) ON [PRIMARY]"

        MyCommand.ExecuteNonQuery()
        MyCommand.CommandText = "CREATE TABLE [dbo].[TELTERA_Posts] ([PostID] [int] IDENTITY (1, 761723) NOT NULL ,[Title] [nvarchar] (250) COLLATE Arabic_CI_AS NOT NULL ,[Content] [nvarchar] (4000) COLLATE Arabic_CI_AS NOT NULL ,[Date] [datetime] NULL CONSTRAINT [DF_TELTERA_Posts_Date]  DEFAULT (getdate()), [StartShow] [datetime] NULL , [EndShow] [datetime] NULL  ) ON [PRIMARY]"

        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "CREATE TABLE [dbo].[Errlog] ([Err_description] [nvarchar] (200) COLLATE Arabic_CI_AS NULL ,[Err_source] [nvarchar] (200) COLLATE Arabic_CI_AS NULL ,[Err_Number] [int] NULL ,[User_Code] [int] NULL ) ON [PRIMARY]"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "CREATE TABLE [dbo].[OutgoingLog] ([Serial] [bigint] IDENTITY (1, 1) NOT NULL ,[NameDabirkhane] [varchar] (50) COLLATE Arabic_CI_AS NOT NULL ,[DatabaseName] [varchar] (100) COLLATE Arabic_CI_AS NOT NULL ,[Year] [varchar] (4) COLLATE Arabic_CI_AS NOT NULL ,[shomareSabt] [nvarchar] (50) COLLATE Arabic_CI_AS NOT NULL ,[ZamaneType] [nvarchar] (8) COLLATE Arabic_CI_AS NOT NULL ,[TarikheType] [nvarchar] (10) COLLATE Arabic_CI_AS NOT NULL ,[KodeTypeKonande] [int] NOT NULL ,) ON [PRIMARY]"
        MyCommand.ExecuteNonQuery()
        MyCommand.CommandText = "CREATE TABLE [dbo].[Received_ECE] ([eID] [int] IDENTITY (1, 1) NOT NULL primary key ,[eDate] [nvarchar] (10) NULL ,[eTime] [nvarchar] (8) NULL ,[eFrom_Name] [nvarchar] (200) NULL ,[eFrom_Add] [nvarchar] (200) NULL ,[eSubject] [nvarchar] (400) NULL ,[eText] [ntext] NULL ,[eRegistred] [nvarchar] (10) NULL ,[eAttachFiles] [nvarchar] (400) NULL ) ON [PRIMARY]"
        MyCommand.ExecuteNonQuery()
        MyCommand.CommandText = "CREATE TABLE [dbo].[Sent_ECE] ([ID] [bigint] NOT NULL ,[ShomSabt] [nvarchar] (50) NULL ,[ReceiverCode] [int] NULL ,[ReceiveType] [tinyint] NULL ,[InOut] [tinyint] NULL ) ON [PRIMARY]"
        MyCommand.ExecuteNonQuery()

        ' These ALTERs run after the CREATEs so that tables from an older schema gain the newer
        ' columns. On freshly created tables the columns already exist, so the ALTERs fail and are
        ' skipped.
        MyCommand.CommandText = "ALTER TABLE  TELTERA_Posts  ADD  StartShow  datetime  DEFAULT  ''  with  values"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "ALTER TABLE  TELTERA_Posts  ADD  EndShow  datetime  DEFAULT  ''  with  values"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "ALTER TABLE  SystemSettings  ADD  OldYearSabtIsValid  int  DEFAULT  '0'  with  values"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "ALTER TABLE  SystemSettings  ADD  HourInLetter  int  DEFAULT  '0'  with  values"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "ALTER TABLE  SystemSettings  ADD  Default_ShekleMatn  int  DEFAULT  '0'  with  values"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "ALTER TABLE  SystemSettings  ADD  FreeNumberIsValid  int  DEFAULT  '0'  with  values"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "ALTER TABLE  SystemSettings  ADD  LimitInDateSearch  int  DEFAULT  '0'  with  values"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "ALTER TABLE SystemSettings ADD TmpOutputNumberIsValid  bit   DEFAULT '0' with  values"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "ALTER TABLE SystemSettings ADD InputSabtWithoutImage  bit   DEFAULT '0' with  values"
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "ALTER TABLE ErrLog drop COLUMN  Err_Number  "
        MyCommand.ExecuteNonQuery()

        MyCommand.CommandText = "ALTER TABLE OnLineKarbar alter COLUMN  Full_Name  NVARCHAR(80) NULL   "
        MyCommand.ExecuteNonQuery()

        ' RepairDatabase.RepairDB runs while the CommonPDabir connection is still open; the
        ' connection closes only after it returns.
        RepairDatabase.RepairDB()
        MyConnNew.Close()

    End Function
    ''' <summary>
    ''' Resets the page to a state with every panel and message hidden and every menu button in its
    ''' neutral color. Each menu handler calls this first and then reveals its own panel.
    ''' </summary>
    Protected Sub DisableAllPanel()
        pnlDabirkhane.Visible = False
        pnlRepair.Visible = False
        lblMessage.Visible = False
        lblMsgDabirkhane.Visible = False
        lblSetting.Visible = False
        pnlSetting.Visible = False

        btnRepair.BackColor = Drawing.Color.WhiteSmoke
        btnDefineDabirkhane.BackColor = Drawing.Color.WhiteSmoke
        btnSetting.BackColor = Drawing.Color.WhiteSmoke
    End Sub
    ''' <summary>
    ''' Shows only the registry panel and highlights its button in orange.
    ''' </summary>
    Protected Sub btnDefineDabirkhane_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefineDabirkhane.Click
        DisableAllPanel()
        pnlDabirkhane.Visible = True
        btnDefineDabirkhane.BackColor = Drawing.Color.FromArgb(255, 155, 0)
    End Sub
    Protected Sub btnRepair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRepair.Click
        DisableAllPanel()
        pnlRepair.Visible = True
        ' Adds an inline TOP style of 70 to the repair panel in addition to making it visible.
        pnlRepair.Style.Add("TOP", "70")

        btnRepair.BackColor = Drawing.Color.FromArgb(255, 155, 0)
    End Sub
    ''' <summary>
    ''' Rebuilds lstDabirkhane from the Dabirkhane rows of the selected year, sorted by description.
    ''' </summary>
    Private Sub FillForm()
        'Fill the list with the Dabirkhaneha of the selected year
        strSql = "SELECT * FROM Dabirkhane where Year = '" & Replace(DrpDnYear.SelectedValue, "'", "''") & "' order by Dscr"
        lstDabirkhane.Items.Clear()
        For Each r As DataRow In CSCode.DBManager.TableHandler.GetDataTable(strSql, SecurityConnectionString, 15).Rows
            lstDabirkhane.Items.Add(r("Dscr"))
            ' Each item displays Dscr and carries DatabaseName as its value; btnDel_Click and
            ' lstDabirkhane_SelectedIndexChanged read these two fields back.
            lstDabirkhane.Items(lstDabirkhane.Items.Count - 1).Value = r("DatabaseName")
        Next
    End Sub
    ''' <summary>
    ''' Shows only the settings panel and highlights its button in orange.
    ''' </summary>
    Protected Sub btnSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetting.Click
        DisableAllPanel()
        pnlSetting.Visible = True
        btnSetting.BackColor = Drawing.Color.FromArgb(255, 155, 0)
    End Sub
    ''' <summary>
    ''' Saves the settings panel into SystemSettings. The slogan is written first, so that a row
    ''' exists before the column-by-column updates run.
    ''' </summary>
    Protected Sub btnOkSetting_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOkSetting.Click
        strSql = "select count(*) from  SystemSettings  "
        ' If the table is empty, a row is inserted with only OutputSlogan set, and the other
        ' columns take their DEFAULTs. The UPDATEs that follow have no WHERE clause, so they apply
        ' to every row in the table.
        If GlUtils.Cnv2Int(GlUtils.ExecuteScalar(strSql, SecurityConnectionString)) > 0 Then
            strSql = "UPDATE SystemSettings  SET OutputSlogan = '" & Replace(txtslogan.Text, "'", "''") & "'"
            GlUtils.ExecuteNonQuery(strSql, SecurityConnectionString, 15)
        Else
            strSql = "insert into SystemSettings  (OutputSlogan) values ('" & Replace(txtslogan.Text, "'", "''") & "')"
            GlUtils.ExecuteNonQuery(strSql, SecurityConnectionString, 15)
        End If


        ' RefreshTime is written directly rather than through UpdateSystemSetting, so a failure
        ' here raises an exception out of the handler instead of setting SettingSaveFailed.
        strSql = "UPDATE SystemSettings  SET RefreshTime = '" & Replace(txtRefreshTime.Text, "'", "''") & "'"
        GlUtils.ExecuteNonQuery(strSql, SecurityConnectionString, 15)

        ' Each call opens its own connection and catches its own errors, so one failed column does
        ' not stop the others. The saved settings can therefore be partly updated when the error
        ' message appears.
        UpdateSystemSetting("OldYearSabtIsValid", cmbOldYearSabt.SelectedValue)

        UpdateSystemSetting("HourInLetter", cmbHourInLetter.SelectedValue)

        UpdateSystemSetting("InputSabtWithOutImage", cmbInputSabtWithoutImage.SelectedValue)

        UpdateSystemSetting("TmpOutputNumberIsValid", cmbTmpOutputNumber.SelectedValue)

        UpdateSystemSetting("Default_ShekleMatn", cmbShekleMatn.SelectedValue)

        UpdateSystemSetting("FreeNumberIsValid", cmbFreeNumber.SelectedValue)

        UpdateSystemSetting("LimitInDateSearch", cmbSearchDateLimit.SelectedValue)

        UpdateSystemSetting("DocDateDirection", cmbDocDateDirection.SelectedValue)

        ' The flag reflects only the UpdateSystemSetting calls above; a failure in the slogan or
        ' RefreshTime writes never reaches this check.
        If SettingSaveFailed Then
            lblSetting.Text = "خطا در ثبت تنظيمات!"
        Else
            lblSetting.Text = "ثبت شد."
        End If
        lblSetting.Visible = True


    End Sub
    ''' <summary>
    ''' Writes one value to a SystemSettings column. The column name is concatenated into the SQL
    ''' text and only the value is passed as a parameter, so callers pass fixed column names.
    ''' </summary>
    Private Sub UpdateSystemSetting(ByVal columnName As String, ByVal value As String)
        Try
            Using conn As New SqlConnection(SecurityConnectionString)
                Using cmd As New SqlCommand("UPDATE SystemSettings  SET " & columnName & " = @Value", conn)
                    cmd.CommandTimeout = 15
                    ' The value is passed as a string, and SQL Server converts it to the column's
                    ' bit or int type. For example, "1" becomes 1, while a non-numeric value
                    ' throws and sets SettingSaveFailed.
                    cmd.Parameters.AddWithValue("@Value", value)
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' The error is swallowed here; the only signal to btnOkSetting is this flag.
            SettingSaveFailed = True
        End Try
    End Sub
    ''' <summary>
    ''' Drops the selected database and then removes its registry row, in that order, so the
    ''' registry row is deleted only after the DROP has succeeded.
    ''' </summary>
    Protected Sub btnDel_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' With nothing selected, the handler shows a message and returns before opening any
        ' connection.
        If lstDabirkhane.SelectedIndex = -1 Then
            lblMsgDabirkhane.Text = "موردي براي حذف انتخاب نشده"
            lblMsgDabirkhane.Visible = True
            Exit Sub

        End If
        ' The connection targets master, because a database cannot be dropped from a connection
        ' that is using it.
        Dim dbConn As New SqlClient.SqlConnection("uid=<db-user>;  pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= master; Data Source=" & DatabaseServerAdd)
        Try
            dbConn.Open()
            Dim dropOk As Boolean = False
            Try
                ' Closing brackets in the name are doubled, so that a name such as A]B becomes
                ' [A]]B] and stays a single identifier.
                strSql = "Drop  DATABASE  [" & Replace(lstDabirkhane.SelectedValue, "]", "]]") & "]"

                GlUtils.ExecuteNonQuery(dbConn, strSql, Nothing, 15)
                dropOk = True

            Catch Ex As Exception
                ' Rethrowing sends the failure to the outer Catch, which shows the error message.
                ' The inner Finally still runs first, and with dropOk False it deletes nothing.
                Throw
            Finally
                dbConn.Close()

                If dropOk Then
                    ' Only reached when the DROP succeeded. The registry row lives in
                    ' CommonPDabir, so a second connection to that catalog is opened.
                    dbConn = New SqlClient.SqlConnection("uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog = CommonPDabir;Data Source=" & DatabaseServerAdd)
                    dbConn.Open()
                    strSql = "DELETE Dabirkhane WHERE DatabaseName='" & Replace(lstDabirkhane.SelectedValue.Trim(), "'", "''") & "'"
                    GlUtils.ExecuteNonQuery(dbConn, strSql, Nothing, 15)
                    dbConn.Close()
                End If

            End Try

            ' Reloads the list so the dropped entry disappears, then clears the edit boxes that
            ' may still hold its values.
            FillForm()
            txtDatabaseName.Text = ""
            txtName.Text = ""
            lblMsgDabirkhane.Text = "حذف شد"
            lblMsgDabirkhane.Visible = True

        Catch ex As Exception
            lblMsgDabirkhane.Text = "خطا در حذف پايگاه داده ها!"
            lblMsgDabirkhane.Visible = True
        Finally
            ' SqlConnection.Close may be called on an already closed connection, so this last
            ' close has no effect after the closes above.
            dbConn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Copies the selected entry into the edit boxes: the item value into txtDatabaseName, the item
    ''' text into txtName, and the year looked up from the registry into txtYear.
    ''' </summary>
    Protected Sub lstDabirkhane_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        txtDatabaseName.Text = lstDabirkhane.SelectedItem.Value
        txtName.Text = lstDabirkhane.SelectedItem.Text
        ' Both sides are trimmed before comparing, so a stored name with surrounding spaces still
        ' matches the trimmed item value.
        txtYear.Text = GlUtils.ExecuteScalar("select Year from Dabirkhane  where ltrim(rtrim(DatabaseName)) = '" & Replace(txtDatabaseName.Text.Trim, "'", "''") & "'", SecurityConnectionString)

    End Sub
    ''' <summary>
    ''' Registers a new database. The sequence is: check for duplicates, create the database on
    ''' master, add a registry row, create its tables, then seed a first user. Each step runs only
    ''' if the earlier ones succeeded.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Dim Dup As Integer
        Dim NewDatabaseName As String
        Try
            ' The name is the filtered txtDatabaseName text plus an underscore and the year,
            ' upper-cased. For example, "sales" with year "99" gives "SALES_99", assuming
            ' GetFilteredStr leaves "sales" unchanged.
            NewDatabaseName = (GetFilteredStr(txtDatabaseName.Text) & "_" & txtYear.Text).ToUpper.Trim
            txtName.Text = GetFilteredStr(txtName.Text)
            ' A duplicate is any row whose description matches once all spaces are removed, or
            ' whose DatabaseName matches exactly. For example, "Main Office" collides with an
            ' existing "MainOffice".
            strSql = "select count(*) from  Dabirkhane WHERE ltrim(rtrim(replace(Dscr,' ',''))) ='" & Replace(Trim(Replace(txtName.Text, " ", "")), "'", "''") & "' or DatabaseName='" & Replace(NewDatabaseName, "'", "''") & "'"
            Dup = GlUtils.Cnv2Int(GlUtils.ExecuteScalar(strSql, SecurityConnectionString))
            If Not Dup = 0 Then
                MyMsg = "تکراري است"
                ' PadRight fills the message with dots up to 45 characters, so a 10-character
                ' message gets 35 dots. hdnShowMsg set to "1" flags the page to show lblMsg.
                lblMsg.InnerText = MyMsg.PadRight(45, ChrW(46))
                hdnShowMsg.Value = "1"
                Exit Sub
            End If

            strConnection = "uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= master; Data Source=" & DatabaseServerAdd
            strSql = "Create  DATABASE  [" & Replace(NewDatabaseName, "]", "]]") & "] COLLATE ARABIC_CI_AS"
            ' The insert and table creation run only when ExecuteNonQuery returns String.Empty.
            ' Any other return, for example when the database already exists, shows the
            ' duplicate-database message instead.
            If GlUtils.ExecuteNonQuery(strSql, strConnection, 15) = String.Empty Then

                ' The registry row is written before the tables are created. If the inner Try then
                ' fails, the new database and its registry row remain, and only the error label is
                ' shown.
                strSql = "INSERT INTO Dabirkhane (DatabaseName,DSCR,Year) VALUES ('" & Replace(NewDatabaseName, "'", "''") & "','" & Replace(Trim(txtName.Text), "'", "''") & "','" & Replace(Trim(txtYear.Text), "'", "''") & "')"
                GlUtils.ExecuteNonQuery(strSql, SecurityConnectionString, 15)

                Try
                    Dim NewConnectionString As String
                    NewConnectionString = "uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= " & NewDatabaseName & ";Data Source=" & DatabaseServerAdd
                    ' CreateTables receives the database name; the connection string built just
                    ' above is used only for the user insert that follows.
                    Dabirkhaneha.CreateTables(NewDatabaseName)

                    ' Seeds row code 0 in the new database's j_karbar table. Its password is
                    ' produced by Cryptographer.Encrypt from fixed arguments, and its access
                    ' letters are a fixed string.
                    strSql = "INSERT INTO j_karbar (CODE,Vahed, NAME, Password, FULL_NAME, Dakheli_Name, Emza,ZirEmza,Unit_Code,LimitAccess, ReplaceMentCode, ReportFormat,Address,Tel,Email) " & "VALUES(0,'1','1','" & Cryptographer.Encrypt("100", "315") & "','کاربر ارشد','','','','0','ABCDEFGKMJNILOPR',0,'WORD','','','')"
                    GlUtils.ExecuteNonQuery(strSql, NewConnectionString, 15)
                    FillForm()
                    txtDatabaseName.Text = ""
                    txtName.Text = ""
                    MyMsg = "دبیرخانه ایجاد شد."
                    lblMsg.InnerText = MyMsg.PadRight(45, ChrW(46))
                    ' A successful create clears the flag, so the message box is not raised even
                    ' though lblMsg has new text.
                    hdnShowMsg.Value = ""
                Catch ex As Exception
                    lblMsgDabirkhane.Text = "خطا !!!! در ايجاد پايگاه داده"
                    lblMsgDabirkhane.Visible = True
                    Exit Sub
                End Try

                ' Runs only when the inner Try completed, because its Catch exits the handler
                ' first.
                lblMessage.Text = "درخواست شما با موفقيت انجام شد."
                lblMessage.Visible = True

            Else
                MyMsg = "پایگاه داده تکراری است"
                lblMsg.InnerText = MyMsg.PadRight(45, ChrW(46))
                hdnShowMsg.Value = "1"
                Exit Sub
            End If
        Catch ex As Exception
            lblMsgDabirkhane.Text = "خطا !!!! در ايجاد پايگاه داده"
            lblMsgDabirkhane.Visible = True
        End Try
    End Sub

End Class
