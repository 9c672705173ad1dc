<%@ Application Language="C#" Inherits="BelriZo.Global" %>
