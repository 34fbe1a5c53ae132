<%@ WebService Class="ProyectoCrudWSVB.VBWSCrud" %>
