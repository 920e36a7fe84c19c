<%@ Page Language="C#" AutoEventWireup="true" Inherits="AjaxEngine" %>
