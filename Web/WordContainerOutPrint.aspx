<%@ Page Language="C#" AutoEventWireup="true" Inherits="WordContainerOutPrint" %>
<!DOCTYPE html>
<html dir="rtl">
<head id="Head1" runat="server"><title>چاپ و ارسال نامه صادره</title></head>
<body>
    <form id="form1" runat="server">
        <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
        <!-- The browser's Word editor control opens hdnHttpPost's document and saves to hdnHttpPost1. -->
        <input type="hidden" id="hdnHttpPost" runat="server" />
        <input type="hidden" id="hdnHttpPost1" runat="server" />
        <input type="hidden" id="hdnTmpFolderName" runat="server" />
        <input type="hidden" id="hdnNewOpen" runat="server" />
        <input type="hidden" id="hdnClosePage" runat="server" />
        <telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server">
            <div id="pnlSendEmail" runat="server">
                <asp:RadioButtonList ID="rdoList_SendType" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">تصویر</asp:ListItem><asp:ListItem Value="2" Selected="True">ECE</asp:ListItem></asp:RadioButtonList>
                <asp:Button ID="btnSend_ECE" runat="server" Text="ارسال" OnClick="btnSend_ECE_Click" />
            </div>
            <div id="pnlAttach" runat="server"><asp:Label ID="Label5" runat="server" Text="پیوست ها" /> <asp:TextBox ID="txtAttachedFiles" runat="server" TextMode="MultiLine" ReadOnly="true" /></div>
        </telerik:RadAjaxPanel>
        <div>
            <input type="submit" id="btnChange" runat="server" value="تغییر متن" />
            <input type="button" id="btnSave" runat="server" value="ذخیره متن" />
            <input type="submit" id="btnPreview" runat="server" value="پیش نمایش" />
            <input type="button" id="btnShowLetterLog" runat="server" value="سابقه" />
            <input type="button" id="btnExit" runat="server" value="خروج" onclick="window.close()" />
        </div>
        <asp:Literal ID="Literal1" runat="server" />
        <textarea id="txtSharheErja" runat="server" readonly="readonly" rows="6" cols="60"></textarea>
    </form>
</body>
</html>
