<%@ WebHandler Class="firmas" %>
