<%@ Control AutoEventWireup="false" Inherits="GuestBook.Foot" %>
