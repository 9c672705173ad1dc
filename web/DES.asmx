<%@ WebService Language="C#" Class="BelriZo.DES" %>
