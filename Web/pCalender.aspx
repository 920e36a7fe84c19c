<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pCalender" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        // A day's cell (its id ends in the day number, its title holds the note) fills the note's boxes.
        function LoadText(id, title) {
            document.getElementById('<%= txtDay.ClientID %>').value = id.substring(id.lastIndexOf('_') + 1);
            document.getElementById('<%= txtDscr.ClientID %>').value = title;
        }
    </script>
    <div>سال <telerik:RadComboBox ID="cmdYear" runat="server" /> ماه <telerik:RadComboBox ID="cmdMonth" runat="server" /></div>
    <div id="contentCal" runat="server"></div>
    <div style="clear:both">روز <asp:TextBox ID="txtDay" runat="server" Columns="2" /> یادداشت <asp:TextBox ID="txtDscr" runat="server" Columns="60" /></div>
    <input type="submit" id="btnSave" runat="server" value="ثبت" onserverclick="btnSave_ServerClick" />
    <input type="submit" id="btnDel" runat="server" value="حذف" onserverclick="btnDel_ServerClick" />
</asp:Content>
