<%@ WebHandler Class="ajxproceso" %>
