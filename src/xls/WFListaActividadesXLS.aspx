<%@ Page AutoEventWireup="false" Inherits="WFListaActividadesXLS" %>
