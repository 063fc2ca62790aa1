<%@ Application Inherits="welriro.Global" %>
