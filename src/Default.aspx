<%@ Page AutoEventWireup="false" Inherits="GuestBook.WebForm1" %>
<%@ Register TagPrefix="uc" TagName="Head" Src="Head.ascx" %>
<%@ Register TagPrefix="uc" TagName="ShowMes" Src="ShowMes.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="Foot.ascx" %>
<uc:Head runat="server" /><uc:ShowMes runat="server" /><uc:Foot runat="server" />
<script type="text/javascript" src="Public/JS/Public.js"></script>
