<%@ Page AutoEventWireup="false" Inherits="welriro.Tests.Admin" %>
