<%@ Page Language="C#" AutoEventWireup="false" EnableSessionState="True" Inherits="AjaxRequest" %>
