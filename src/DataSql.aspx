<%@ Page AutoEventWireup="false" Inherits="GuestBook.NewMessage" %>
