<%@ Page AutoEventWireup="false" Inherits="signin" %>
