<%@ Page Language="C#" AutoEventWireup="true" Inherits="saveaccactive" %>
<form id="form1" runat="server"></form>
