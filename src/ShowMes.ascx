<%@ Control AutoEventWireup="false" Inherits="GuestBook.ShowMes" %>
