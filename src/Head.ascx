<%@ Control AutoEventWireup="false" Inherits="GuestBook.Head" %>
