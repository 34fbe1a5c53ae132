<%@ Control AutoEventWireup="true" Inherits="ProyectoCrudWSVB.ViewSwitcher" %>
<div id="viewSwitcher">
    Vista <%: CurrentView %> | <a href="<%: SwitchUrl %>">Cambiar a <%: AlternateView %></a>
</div>
