<%@ WebHandler Language="C#" Class="GetImage" %>
