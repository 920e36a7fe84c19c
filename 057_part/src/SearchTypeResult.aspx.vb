' Lists the current user's unregistered output records in a Telerik grid and opens a selected
' record or a report of the list. Page_Load builds the base query once and keeps it in
' UserSession.tmpQueryStr. FillGrid adds an ORDER BY from Session("SortField"), fills the computed
' columns and stores the table in UserSession.tmpDataTable. Clicking a row splits its packed "gg"
' key in FillForm to build an Output object. The report button renames the stored table's columns
' for the report viewer.
Imports Telerik.Web.UI
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports Automation

Partial Public Class SearchTypeResult
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Dim MyTransaction As SqlTransaction
    ''' <summary>
    ''' Page_Load writes the base query here, and FillGrid overwrites it with the sorted version.
    ''' </summary>
    Dim strSql As String
    ''' <summary>
    ''' Holds the "gg" parts of the current row: 0 type_code, 1 type_date, 2 type_time, 3 EMZA_CODE,
    ''' 4 TEXT_SHAPE, 5 FormNo, 6 ESLAHI, 7 Emza, 8 TAMAM.
    ''' </summary>
    Dim TArray() As String
    Dim i As Integer = 0
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        InitializeComponent()
    End Sub

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If IsNothing(UserInfo.Code) Then
            ' Passing True ends the response, so nothing below runs without a user code.
            Response.Redirect("plogin.aspx?ID=20", True)
        End If
        Response.Cache.SetCacheability(HttpCacheability.[NoCache])
        Dim SearchType As String = Request("ID")
        ' The query is rebuilt only for ID "MyType"; otherwise the query already in the session is
        ' reused.
        If SearchType = "MyType" Then
            ' CurrentPosition is an empty placeholder that FillGrid fills. "gg" packs nine fields
            ' with semicolons and serves as the row key. j_girande joins the FROM list only when
            ' Session("ReceivePerson") is non-empty.
            strSql = ("select distinct  '' as CurrentPosition, " &
                     " a.full_name as FULL_NAME, JKT.FULL_NAME as FULL_NAME2,z.Mozou ,z.type_time,z.type_date,(str(z.type_code)+ ';'+z.type_date+';'+z.type_time+';'+str(z.EMZA_CODE)+';'+TEXT_SHAPE+';'+str(z.FormNo)+';'+str(z.ESLAHI)+';'+str(z.Emza)+';'+str(z.TAMAM)) as gg " &
                     " from output Z, j_karbar a, j_Karbar JKT  ") +
                     IIf(Session("ReceivePerson") <> "", ",j_girande EE ", "") +
                     (" where (z.emza_code=a.code) " &
                     " and  (z.Type_code=JKT.code) " &
                     " and  (Z.SABT = 0)" &
                     " and  " &
                     "z.TYPE_CODE = ") +
                     UserInfo.Code.ToString


            ' Saved so that sort and page postbacks can reuse it without rebuilding.
            UserSession.tmpQueryStr = strSql
        End If

        If UserSession.tmpMsg <> String.Empty Then
            Dim TempMsg = UserSession.tmpMsg
            ' Cleared before it is shown, so the message appears only once.
            UserSession.tmpMsg = String.Empty
            GlUtils.ShowMsg(Master, "توجه", TempMsg, 350)
            FillGrid(Session("SortField"))
        End If
        Try
            If Not IsPostBack Then


                GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "")
                ' First visit defaults to newest type date first.
                Session("SortField") = "TYPE_DATE"
                FillGrid(Session("SortField"))
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub FillGrid(ByVal SortField As String)

        Try
            ' The order is always descending. SortField is either TYPE_DATE or an expression
            ' accepted by IsGridSortExpression.
            strSql = UserSession.tmpQueryStr & " order by " & SortField & " DESC"

            Dim ResultTable As DataTable = (New CSCode.DBManager.TableHandler(UserSession.ConnStr, "SearchTypeResult", strSql)).Table
            For Each myrow In ResultTable.Rows
                myrow("full_name") = GlUtils.Num2Farsi((myrow("full_name").ToString))
                myrow("Mozou") = GlUtils.Num2Farsi((myrow("Mozou").ToString))
                myrow("Full_Name2") = GlUtils.Num2Farsi((myrow("Full_Name2").ToString))
                myrow("type_Date") = GlUtils.Num2Farsi((myrow("type_Date").ToString))
                TArray = Split(myrow("gg").ToString, ";")
                ' For gg "12;D;T;5;S;3;0;1;1", this passes 12, D, T, 0 and 1. CInt accepts the
                ' leading spaces that STR() pads numbers with.
                myrow("CurrentPosition") = Output.GetCurrentPositionNameFromDB(CInt(TArray(0)), TArray(1), TArray(2), TArray(6), TArray(8))
            Next

            grdCartable.DataSource = ResultTable
            grdCartable.DataBind()
            ' Kept for btnCallRep_Click, which reuses this table instead of querying again.
            UserSession.tmpDataTable = ResultTable
        Catch ex As Exception
            GlUtils.ShowMsg(Master, "توجه", ex.Message, 350)
        End Try

    End Sub

    Private Sub grdCartable_Load()

    End Sub

    Private Sub grdCartable_ItemCommand(source As Object, e As GridCommandEventArgs) Handles grdCartable.ItemCommand

        GlUtils.RegLog("grdCartable_ItemCommand", Path.GetFileName(Request.Path), "", "", "", "", "")
        ' ItemIndex -1 excludes non-data items such as the header.
        If Not e.Item Is Nothing And Not e.Item.ItemIndex = -1 Then
            TelerikUtil.SetGridRowBackColor(grdCartable, e.Item.ItemIndex)

            FillForm((CType(grdCartable.MasterTableView.DataKeyValues(e.Item.ItemIndex), Hashtable))("gg").ToString)
            ' FillForm leaves outputObj as Nothing on failure, so the viewer opens only for a
            ' loaded record.
            If UserSession.outputObj IsNot Nothing Then
                ClientScript.RegisterStartupScript(Me.GetType(), "modal", GlUtils.GetWinOpenScript(String.Format("WordContainerCustom.aspx?ID= {0}|SearchTypeResult", Cryptographer.Encrypt("view", "315")), UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
            End If

        End If

    End Sub

    Private Sub FillForm(ByVal Key As String)
        Try
            ' Only the first three parts are used; Trim strips the padding from STR().
            Dim t() As String = Split(Key, ";")

            Dim f_type As Integer = GlUtils.Cnv2Int(t(0))
            Dim TypeDate As String = Trim(t(1))
            Dim TypeTime As String = Trim(t(2))
            ' The connection is disposed when the Using block ends, so the Output object is built
            ' while it is open.
            Using Conn As New SqlConnection(UserSession.ConnStr.ToString)
                Conn.Open()
                Dim outputObj As New Output(f_type, TypeDate, TypeTime, Conn, Nothing, True)
                UserSession.outputObj = outputObj
            End Using

        Catch ex As Exception
            UserSession.outputObj = Nothing
            GlUtils.ShowMsg(Master, "توجه", ex.Message, 350)
        End Try
    End Sub

    Private Sub grdCartable_SortCommand(source As Object, e As GridSortCommandEventArgs) Handles grdCartable.SortCommand
        ' The expression is checked before being stored and joined into the ORDER BY text; unknown
        ' expressions cancel the sort.
        If Not IsGridSortExpression(e.SortExpression) Then
            e.Canceled = True
            Return
        End If
        Session("SortField") = e.SortExpression
        FillGrid(Session("SortField"))
    End Sub

    Private Function IsGridSortExpression(ByVal SortExpression As String) As Boolean
        If String.IsNullOrEmpty(SortExpression) Then Return False
        For Each col As GridColumn In grdCartable.MasterTableView.RenderColumns
            ' The match ignores case, so "type_date" matches a column sorted on "TYPE_DATE".
            If String.Equals(col.SortExpression, SortExpression, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Private Sub grdCartable_PageIndexChanged(source As Object, e As GridPageChangedEventArgs) Handles grdCartable.PageIndexChanged
        grdCartable.CurrentPageIndex = e.NewPageIndex
        ' Paging keeps the current sort field.
        FillGrid(Session("SortField"))
    End Sub

    Protected Sub grdCartable_PreRender(sender As Object, e As EventArgs) Handles grdCartable.PreRender
        grdCartable_Load()
    End Sub

    Protected Sub btnCallRep_Click(sender As Object, e As EventArgs) Handles btnCallRep.Click
        GlUtils.RegLog("btnCallRep_Click", Path.GetFileName(Request.Path), "", "", "", "", "")
        Dim tmpTable As DataTable = CType(UserSession.tmpDataTable, DataTable)
        Try

            ' Remove throws when a column is absent; the empty catch lets renaming continue with
            ' whatever was removed.
            tmpTable.Columns.Remove("gg")
            tmpTable.Columns.Remove("CLASS_COD")
        Catch ex As Exception

        End Try

        ' Keys are upper case, so each lookup upper-cases the column name; for example, "Mozou"
        ' matches "MOZOU".
        Dim Formalnames As New Dictionary(Of String, String) _
       From {
       {"MOZOU", "موضوع"},
       {"FULL_NAME", "امضا کننده"},
       {"FULL_NAME2", "تایپ کننده"},
       {"TYPE_DATE", "تاریخ تایپ"},
       {"TYPE_TIME", "زمان تایپ"},
       {"CURRENTPOSITION", "موقعیت فعلی"}
       }
        For Each col As DataColumn In tmpTable.Columns
            If Formalnames.ContainsKey(col.ColumnName.ToUpper) Then
                col.ColumnName = Formalnames(col.ColumnName.ToUpper)
            End If
        Next
        ' The renamed table replaces the session copy that pReportViewer.aspx reads.
        UserSession.tmpDataTable = tmpTable

        ClientScript.RegisterStartupScript(Me.GetType(), "modal", GlUtils.GetWinModalScript("pReportViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
    End Sub
End Class
