<%@ Page AutoEventWireup="false" Inherits="GuestBook.SubForm" %>
<%@ Register TagPrefix="uc" TagName="Head" Src="Head.ascx" %>
<%@ Register TagPrefix="uc" TagName="SubIt" Src="SubIt.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="Foot.ascx" %>
<uc:Head runat="server" /><uc:SubIt runat="server" /><uc:Foot runat="server" />
<script type="text/javascript" src="Public/JS/Public.js"></script>
