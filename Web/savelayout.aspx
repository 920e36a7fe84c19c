<%@ Page Language="C#" AutoEventWireup="true" Inherits="savelayout" %>
