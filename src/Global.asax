<%@ Application Inherits="ProyectoCrudWSVB.Global_asax" %>
