<%@ Page AutoEventWireup="false" Inherits="GuestBook.admin" %>
