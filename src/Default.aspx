<%@ Page Title="ProyectoCrudWSVB" MasterPageFile="~/Site.Mobile.Master" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h1>ProyectoCrudWSVB</h1>
    <p><a href="VBWSCrud.asmx">VBWSCrud</a>: InsertarVB, ModificarVB y EliminarVB sobre Alumnos, Maestros y Directivos.</p>
</asp:Content>
