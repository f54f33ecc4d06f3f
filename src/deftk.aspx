<%@ Page AutoEventWireup="false" Inherits="deftk" %>
