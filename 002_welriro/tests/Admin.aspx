<%@ Page Inherits="welriro.Tests.Admin" %>
