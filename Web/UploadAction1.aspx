<%@ Page Language="C#" AutoEventWireup="true" Inherits="UploadAction" %>
