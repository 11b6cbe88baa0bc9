<%@ Application Inherits="zipit11.Global" %>
