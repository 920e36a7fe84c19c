<%@ Page Language="C#" AutoEventWireup="true" Inherits="pFileViewer" %>
