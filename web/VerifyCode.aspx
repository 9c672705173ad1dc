<%@ Page Language="C#" Inherits="BelriZo.VerifyCode" %>
