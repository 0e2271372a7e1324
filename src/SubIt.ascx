<%@ Control AutoEventWireup="false" Inherits="GuestBook.SubIt" %>
